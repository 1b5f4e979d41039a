Namespace Tormevo.Model

    ''' <summary>
    ''' Case investigation record, as the view models read it.
    ''' </summary>
    Public Class CaseInvestigation
        Inherits ModelBase

    End Class

End Namespace
