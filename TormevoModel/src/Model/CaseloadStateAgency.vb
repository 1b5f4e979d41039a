Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload state agency record, as the view models read it.
    ''' </summary>
    Public Class CaseloadStateAgency
        Inherits ModelBase

    End Class

End Namespace
