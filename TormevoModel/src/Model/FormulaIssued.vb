Namespace Tormevo.Model

    ''' <summary>
    ''' Formula issued record, as the view models read it.
    ''' </summary>
    Public Class FormulaIssued
        Inherits ModelBase

        Public Shared Function GetIssuedFormulaFromInventoryOrWarehouse(ClinicID As Integer, LocalAgencyID As Integer, StateAgencyID As Integer, FamilyWICID As String, StartDate As Date, EndDate As Date, IsIncludeFormulaWareHouse As Boolean) As List(Of FormulaIssued)
            Return DataServicesFactory.GetFoodDataService().GetIssuedFormulaFromInventoryOrWarehouse(ClinicID, LocalAgencyID, StateAgencyID, FamilyWICID, StartDate, EndDate, IsIncludeFormulaWareHouse)
        End Function
        ''' <summary>The clinic that issued the formula.</summary>
        Public Property ClinicID As Integer

        ''' <summary>The WIC ID of the family the formula was issued to.</summary>
        Public Property FamilyWICID As String

        ''' <summary>When the formula was issued.</summary>
        Public Property IssuedDate As Date

        ''' <summary>True when it came from the formula warehouse, not the clinic inventory.</summary>
        Public Property IsFromFormulaWarehouse As Boolean

    End Class

End Namespace
