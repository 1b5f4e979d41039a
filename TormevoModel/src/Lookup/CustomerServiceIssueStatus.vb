Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Customer service issue status lookup item.
    ''' </summary>
    Public Class CustomerServiceIssueStatus
        Inherits LookupBase

    End Class

End Namespace
