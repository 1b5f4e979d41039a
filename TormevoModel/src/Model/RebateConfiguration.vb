Namespace Tormevo.Model

    ''' <summary>
    ''' Which report prints a formula supplier's rebate invoices (EBT and paper invoices each have
    ''' their own).
    ''' </summary>
    Public Class RebateConfiguration
        Inherits ModelBase

        Public Property FormulaSupplierID As Integer
        Public Property IsEBT As Boolean
        Public Property ReportID As Integer

        ''' <summary>The report of the supplier's rebate invoices (EBT or paper); Nothing when none is configured.</summary>
        Public Shared Function GetRebateReportForSupplier(FormulaSupplierID As Integer, IsEBT As Boolean) As Integer?
            Dim _Configuration = DataServicesFactory.GetFinanceDataService().GetRebateConfigurations().
                FirstOrDefault(Function(_C) _C.FormulaSupplierID = FormulaSupplierID AndAlso _C.IsEBT = IsEBT)
            Return If(_Configuration Is Nothing, CType(Nothing, Integer?), _Configuration.ReportID)
        End Function

    End Class

End Namespace
