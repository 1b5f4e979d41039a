Namespace Tormevo.Model

    ''' <summary>
    ''' Comment record, as the view models read it.
    ''' </summary>
    Public Class Comment
        Inherits ModelBase

        Public Property CommentDate As Date
        Public Property CommentThreadID As Integer
        Public Property CommentTrackingID As Integer
        Public Property Content As String
        Public Property IsActive As Boolean
        Public Property CreatedByAppUser As AppUser
        Public Property PlainText As String

    End Class

End Namespace
