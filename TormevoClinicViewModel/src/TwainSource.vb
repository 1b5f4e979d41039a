''' <summary>
''' Describes a source by its name and whether it is 32-bit, for binding. Each setter compares the
''' new value with the stored one and raises the change notification only when they differ. The
''' constructor does nothing, so Name starts as Nothing and Is32Bit as False.
''' </summary>
Public Class TwainSource
  Inherits ViewModelBase

#Region " Fields "

  Private m_Name As String
  Private m_Is32Bit As Boolean

#End Region

#Region " Properties "

  ''' <summary>
  ''' Name
  ''' </summary>
  Public Property Name As String
    Get
      Return m_Name
    End Get
    Set(value As String)
      If Not Equals(m_Name, value) Then
        m_Name = value
        RaisePropertyChanged("Name")
      End If
    End Set
  End Property


  ''' <summary>
  ''' Is32Bit
  ''' </summary>
  Public Property Is32Bit As Boolean
    Get
      Return m_Is32Bit
    End Get
    Set(value As Boolean)
      If Not Equals(m_Is32Bit, value) Then
        m_Is32Bit = value
        RaisePropertyChanged("Is32Bit")
      End If
    End Set
  End Property


#End Region

#Region " Commands "

#End Region

#Region " Methods "
#End Region

#Region " Constructors "

  Public Sub New()

  End Sub

#End Region

#Region " Control Event Handlers "
#End Region

#Region " DB "
#End Region

End Class
