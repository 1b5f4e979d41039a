Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Customer service issue type lookup item.
    ''' </summary>
    Public Class CustomerServiceIssueType
        Inherits LookupBase

        Public Property IssueTypeCategory As Integer

    End Class

End Namespace
