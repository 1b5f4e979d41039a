Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Minimum Inventory record, as the view models read it.
    ''' </summary>
    Public Class VendorMinimumInventory
        Inherits ModelBase

        Public Property PeerGroupID As Integer
        Public Property VendorMinimumInventoryDetails As List(Of VendorMinimumInventoryDetail)

        ''' <summary>The peer group's minimum inventory with its details; Nothing when it has none.</summary>
        Public Shared Function GetCurrentVendorMinimumInventoryForPriceSurvey(PeerGroupID As Integer) As VendorMinimumInventory
            Return DataServicesFactory.GetVendorDataservice().GetCurrentVendorMinimumInventoryForPriceSurvey(PeerGroupID)
        End Function

        ''' <summary>How many peer groups' minimum inventory or price survey holds that food subcategory.</summary>
        Public Shared Function SearchVendorPriceSurveyAndMinimumInventoryDefintion(FoodSubcategoryID As Integer) As Integer
            Return DataServicesFactory.GetVendorDataservice().SearchVendorPriceSurveyAndMinimumInventoryDefintion(FoodSubcategoryID)
        End Function

        ''' <summary>Saves the inventory with its details (new when ID is 0) and keeps the ID it got.</summary>
        Public Function Save() As Integer
            ID = DataServicesFactory.GetVendorDataservice().SaveVendorMinimumInventory(Me)
            Return ID
        End Function
    End Class
End Namespace
