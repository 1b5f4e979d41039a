Namespace Tormevo.Model
    ''' <summary>
    ''' Year End Close record, as the view models read it.
    ''' </summary>
    Public Class YearEndClose
        Inherits ModelBase

        Public Property FiscalYearID As Integer
        Public Property StateAgencyID As Integer
        Public Property YearClosedByAppUserID As Integer
        Public Property YearClosedOnDateTime As Date

        ''' <summary>Saves the closing of the agency's fiscal year; returns its ID.</summary>
        Public Function Save() As Integer
            Return DataServicesFactory.GetFinanceDataService().SaveYearEndClose(Me)
        End Function

        ''' <summary>True once the state agency has closed the fiscal year.</summary>
        Public Shared Function IsFiscalYearClosed(FiscalYearID As Integer, StateAgencyID As Integer) As Boolean
            Return DataServicesFactory.GetFinanceDataService().IsFiscalYearClosed(FiscalYearID, StateAgencyID)
        End Function
    End Class
End Namespace
