Namespace Tormevo.Model

    ''' <summary>
    ''' Case investigator record, as the view models read it.
    ''' </summary>
    Public Class CaseInvestigator
        Inherits ModelBase

    End Class

End Namespace
