Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Compliance buy status lookup item.
    ''' </summary>
    Public Class ComplianceBuyStatus
        Inherits LookupBase

    End Class

End Namespace
