Namespace Tormevo.Model
    ''' <summary>
    ''' One row of a vendor's minimum inventory: a category minimum, an inventory rule of a
    ''' subcategory (package type) or a price-survey line (UPC) of a subcategory.
    ''' </summary>
    Public Class VendorMinimumInventoryDetail
        Inherits ModelBase

        Public Property FoodSubCategoryID As Integer
        Public Property IsVariety As Boolean
        Public Property VarietyComment As String
        Public Property Quantity As Integer
        Public Property IsCategoryMinimum As Boolean
        Public Property InventoryCtMinimumInventoryDefinitionTypeID As Integer?
        Public Property SurveyCtMinimumInventoryDefinitionTypeID As Integer?
        Public Property MinimumStockingRequirementlkPackageTypeID As Integer?
        Public Property InventorylkPackageTypeID As Integer?
        Public Property UPCID As Integer?
        Public Property AvailableonPriceSurvey As Boolean
        Public Property RequiredOnPriceSurvey As Boolean
        Public Property CalculateNTEByPackageType As Boolean
    End Class
End Namespace
