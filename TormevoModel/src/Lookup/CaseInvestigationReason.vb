Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Case investigation reason lookup item.
    ''' </summary>
    Public Class CaseInvestigationReason
        Inherits LookupBase

    End Class

End Namespace
