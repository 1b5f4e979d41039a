Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload state agency record, as the view models read it.
    ''' </summary>
    Public Class CaseloadStateAgency
        Inherits ModelBase

        Public Property CaseloadAmount As Decimal
        Public Property CommentThreadID As Integer?
        Public Property FiscalYearID As Integer
        Public Property StateAgencyID As Integer
        Public Property Version As Integer

    End Class

End Namespace
