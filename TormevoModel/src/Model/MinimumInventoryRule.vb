Namespace Tormevo.Model
    ''' <summary>
    ''' Minimum Inventory Rule record, as the view models read it.
    ''' </summary>
    Public Class MinimumInventoryRule
        ''' <summary>
        ''' The class does not inherit ModelBase, so a rule carries no ID or audit stamps of its
        ''' own.
        ''' </summary>
        Public Property FoodCategoryId As Integer
        Public Property FoodSubcategoryId As Integer
        ''' <summary>
        ''' The descriptions are held as set and are not derived from the IDs above, so keep each
        ''' one matched to its ID.
        ''' </summary>
        Public Property FoodCategoryDescription As String
        Public Property FoodSubcategoryDescription As String
        Public Property Quantity As Integer
        Public Property IsSurveyOnly As Boolean
        Public Property PeerGroupId As Integer
        Public Property VendorMinimumInventoryId As Integer
        Public Property IsCategoryMinimum As Boolean
        Public Property IsVariety As Boolean
        Public Property VarietyComment As String
        Public Property InventoryDefinitionTypeID As Integer
        Public Property SurveyDefinitionTypeID As Integer
        ''' <summary>
        ''' Nullable, unlike the other IDs here, so a rule may have no UPC or package type set.
        ''' </summary>
        Public Property UPCID As Integer?
        Public Property MinimumStockingRequirementlkPackageTypeID As Integer?
        Public Property IsCalculateNTEByPackageType As Boolean
        Public Property PackageTypeName As String
    End Class
End Namespace
