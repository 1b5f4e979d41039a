Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Customer service issue resolution type lookup item.
    ''' </summary>
    Public Class CustomerServiceIssueResolutionType
        Inherits LookupBase

    End Class

End Namespace
