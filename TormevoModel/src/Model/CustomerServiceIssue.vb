Namespace Tormevo.Model

    ''' <summary>
    ''' Customer service issue record, as the view models read it.
    ''' </summary>
    Public Class CustomerServiceIssue
        Inherits ModelBase

    End Class

End Namespace
