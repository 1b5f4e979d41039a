''' <summary>
''' Holds one time choice as an integer key, a TimeSpan value and display text, with IsDirty derived
''' from the text alone.
''' </summary>
Public Class TimeOption
  Public ReadOnly Property IsDirty() As Boolean
    Get
      ' Only DisplayValue counts here, so setting Key or Value alone leaves this False; Nothing or
      ' "" gives False.
      Return Not String.IsNullOrEmpty(DisplayValue)
    End Get
  End Property
  Public Property Key() As Integer
    Get
      Return _key
    End Get
    Set(value As Integer)
      _key = value
    End Set
  End Property
  Private _key As Integer
  Public Property Value() As TimeSpan
    Get
      Return _value
    End Get
    Set(value As TimeSpan)
      _value = value
    End Set
  End Property
  Private _value As TimeSpan
  Public Property DisplayValue() As String
    Get
      Return _displayValue
    End Get
    Set(value As String)
      _displayValue = value
    End Set
  End Property
  Private _displayValue As String
End Class
