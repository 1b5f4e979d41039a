''' <summary>
''' Turns a DictionaryEntry into an integer ID and a string Name.
''' </summary>
Public Class DictionaryEntryHelper
    Public Sub New(DictEntry As DictionaryEntry)
        ID = CType(DictEntry.Key, Integer)
        Name = CStr(DictEntry.Value)
    End Sub

    Public Property ID As Integer
    Public Property Name As String
End Class
