Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Document Result record, as the view models read it.
    ''' </summary>
    Public Class TelehealthDocumentResult
        Public Property FilePath As String
        Public Property TelehealthDocumentTypeName As String
        Public Property FileExt As String
    End Class
End Namespace
