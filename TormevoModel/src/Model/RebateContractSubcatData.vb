Namespace Tormevo.Model

    ''' <summary>
    ''' A rebate contract as the food authorization screens compare it with a food subcategory's
    ''' timeframe: its contract number and period.
    ''' </summary>
    Public Class RebateContractSubcatData

        Public Property RebateContractID As Integer
        Public Property ContractId As String
        Public Property ContractStartDate As Date
        Public Property ContractEndDate As Date

        ''' <summary>The rebate contracts with a detail for that food subcategory.</summary>
        Public Shared Function SearchRebateContractsForSubcategory(FoodSubcategoryID As Integer) As List(Of RebateContractSubcatData)
            Return DataServicesFactory.GetFinanceDataService().SearchRebateContractsForSubcategory(FoodSubcategoryID)
        End Function

    End Class

End Namespace
