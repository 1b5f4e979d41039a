Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Case appeal reason lookup item.
    ''' </summary>
    Public Class CaseAppealReason
        Inherits LookupBase

    End Class

End Namespace
