Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Case appeal status lookup item.
    ''' </summary>
    Public Class CaseAppealStatus
        Inherits LookupBase

    End Class

End Namespace
