Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Customer service issue type lookup item.
    ''' </summary>
    Public Class CustomerServiceIssueType
        Inherits LookupBase

    End Class

End Namespace
