Namespace Tormevo.Model
    ''' <summary>
    ''' Rebate Contract record, as the view models read it.
    ''' </summary>
    Public Class RebateContract
        Inherits ModelBase

        Public Property RebateContractDetails As List(Of RebateContractDetail)
        Public Property ContractStartDate As Date
        Public Property ScannedDocuments As List(Of RebateContractScannedDocument)
        Public Property ContractId As String
        Public Property CommentThreadID As Integer?
        Public Property Description As String
        Public Property ContractEndDate As Date
        Public Property AccountNumber As String
        Public Property FormulaSupplier As FormulaSupplier
        Public Property FormulaSupplierID As Integer
        ''' <summary>True for a contract kept for a forecast component's rebate contract change, not for invoicing.</summary>
        Public Property IsForecastingModel As Boolean

        Public Shared Function GetRebateContractbyId(ID As Integer) As RebateContract
            Return DataServicesFactory.GetFinanceDataService().GetRebateContract(ID)
        End Function

        ''' <summary>The forecast contracts of the supplier (any when Nothing) running between the dates (open when Nothing).</summary>
        Public Shared Function GetRebateContractsForForecastModeling(FormulaSupplierID As Integer?, StartDate As Date?, EndDate As Date?) As List(Of RebateContract)
            Return DataServicesFactory.GetFinanceDataService().GetRebateContracts(FormulaSupplierID, StartDate, EndDate, True)
        End Function

        ''' <summary>The invoicing (non-forecast) contracts of the supplier (any when Nothing) running between the dates (open when Nothing).</summary>
        Public Shared Function GetRebateContractsForNormalNonForecastRelated(FormulaSupplierID As Integer?, StartDate As Date?, EndDate As Date?) As List(Of RebateContract)
            Return DataServicesFactory.GetFinanceDataService().GetRebateContracts(FormulaSupplierID, StartDate, EndDate, False)
        End Function

        Public Shared Function SaveOrUpdateRebateContract(Contract As RebateContract) As RebateContract
            Return DataServicesFactory.GetFinanceDataService().SaveRebateContract(Contract)
        End Function

        ''' <summary>
        ''' Moves the food prescriptions to the new rebate contract's formulas: in every food
        ''' prescription made on or after PriorEffectiveDate (the prior contract's start), each
        ''' detail of a prior food subcategory of the pairs (prior, new) gets the new subcategory,
        ''' from NewEffectiveDate on. True once stored.
        ''' </summary>
        Public Shared Function ChangePrescriptionsBasedOnNewRebateContract(PriorEffectiveDate As Date, NewEffectiveDate As Date, FoodSubcategories As List(Of Tuple(Of Integer, Integer))) As Boolean
            Return DataServicesFactory.GetFinanceDataService().ChangePrescriptionsForRebateContract(PriorEffectiveDate, NewEffectiveDate, FoodSubcategories)
        End Function
    End Class
End Namespace
