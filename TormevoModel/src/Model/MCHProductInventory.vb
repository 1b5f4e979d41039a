Namespace Tormevo.Model
    ''' <summary>
    ''' MCHProduct Inventory record, as the view models read it.
    ''' </summary>
    Public Class MCHProductInventory
        Public Shared Function GetAllMCHProductInventory() As Object
            Return DataServicesFactory.GetInventoryDataService().GetAllMCHProductInventory()
        End Function
    End Class
End Namespace
