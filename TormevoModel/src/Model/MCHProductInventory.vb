Namespace Tormevo.Model
    ''' <summary>
    ''' MCHProduct Inventory record, as the view models read it.
    ''' </summary>
    Public Class MCHProductInventory
        Inherits ModelBase

        Public Shared Function GetAllMCHProductInventory() As List(Of MCHProductInventory)
            Return DataServicesFactory.GetInventoryDataService().GetAllMCHProductInventory()
        End Function
    End Class
End Namespace
