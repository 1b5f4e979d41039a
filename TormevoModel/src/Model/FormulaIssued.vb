Namespace Tormevo.Model

    ''' <summary>
    ''' Formula issued record, as the view models read it.
    ''' </summary>
    Public Class FormulaIssued
        Inherits ModelBase

        Public Shared Function GetIssuedFormulaFromInventoryOrWarehouse(ClinicID As Integer, LocalAgencyID As Integer, StateAgencyID As Integer, FamilyWICID As Integer, StartDate As Date, EndDate As Date, IsIncludeFormulaWareHouse As Object) As List(Of FormulaIssued)
            Return DataServicesFactory.GetFoodDataService().GetIssuedFormulaFromInventoryOrWarehouse(ClinicID, LocalAgencyID, StateAgencyID, FamilyWICID, StartDate, EndDate, IsIncludeFormulaWareHouse)
        End Function
    End Class

End Namespace
