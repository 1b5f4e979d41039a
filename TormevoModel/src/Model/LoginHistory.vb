Namespace Tormevo.Model

    ''' <summary>
    ''' One sign-in attempt: who, from where, whether it succeeded and the page it was made on.
    ''' </summary>
    Public Class LoginHistory
        Inherits ModelBase

        Public Property AppUserID As Integer?
        Public Property UserName As String
        Public Property IsSuccessful As Boolean
        Public Property LastAccessedNavPageID As Integer
        Public Property IPAddress As String

    End Class

End Namespace
