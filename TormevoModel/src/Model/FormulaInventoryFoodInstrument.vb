Namespace Tormevo.Model

    ''' <summary>
    ''' A food instrument whose formula was handed out from a clinic's formula inventory or from the
    ''' CAP warehouse.
    ''' </summary>
    Public Class FormulaInventoryFoodInstrument
        Inherits ModelBase

        Public Property FoodInstrumentID As Integer
        Public Property ClinicID As Integer
        ''' <summary>The formula came from the CAP warehouse rather than the clinic's inventory.</summary>
        Public Property IsCAPWarehouse As Boolean

        ''' <summary>The clinic's food instruments with formula from its inventory that still wait for a signature.</summary>
        Public Shared Function GetFoodInstrumentIDListAssociatedToInventoryWithSignaturePending(ClinicID As Integer) As List(Of Integer)
            Return DataServicesFactory.GetFoodDataService().GetFormulaInventoryFoodInstrumentIDsWithSignaturePending(ClinicID, False)
        End Function

        ''' <summary>The clinic's food instruments with formula from the CAP warehouse that still wait for a signature.</summary>
        Public Shared Function GetFoodInstrumentIDListAssociatedToCAPWarehouseWithSignaturePending(ClinicID As Integer) As List(Of Integer)
            Return DataServicesFactory.GetFoodDataService().GetFormulaInventoryFoodInstrumentIDsWithSignaturePending(ClinicID, True)
        End Function


        ''' <summary>Those of the food instruments (of the current clinic, waiting for a signature) whose formula came from the clinic's inventory.</summary>
        Public Shared Function FindFoodInstrumentIDListAssociatedToInventory(FoodInstrumentIDs As List(Of Integer)) As List(Of Integer)
            Dim pending = GetFoodInstrumentIDListAssociatedToInventoryWithSignaturePending(Clinic.Current.ID)
            Return If(FoodInstrumentIDs, New List(Of Integer)).Where(Function(id) pending.Contains(id)).Distinct().ToList()
        End Function

        ''' <summary>Those of the food instruments (of the current clinic, waiting for a signature) whose formula came from the CAP warehouse.</summary>
        Public Shared Function FindFoodInstrumentIDListAssociatedToCAPWarehouse(FoodInstrumentIDs As List(Of Integer)) As List(Of Integer)
            Dim pending = GetFoodInstrumentIDListAssociatedToCAPWarehouseWithSignaturePending(Clinic.Current.ID)
            Return If(FoodInstrumentIDs, New List(Of Integer)).Where(Function(id) pending.Contains(id)).Distinct().ToList()
        End Function
    End Class

End Namespace
