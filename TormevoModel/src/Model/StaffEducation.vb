Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Education record, as the view models read it.
    ''' </summary>
    Public Class StaffEducation
        Inherits ModelBase

        Public Property StaffEducationStatusID As Integer
        Public Property CommentThreadID As Integer?
        Public Property StartDate As Date
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property Description As String
        Public Property CompletionDate As Date
        Public Property AppUserID As Integer
    End Class
End Namespace
