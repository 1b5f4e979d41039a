''' <summary>
''' A food subcategory under a food category in the minimum inventory definitions tree.
''' </summary>
Public Class MinimumInventoryFoodSubcategoryTreeNode
    Inherits ViewModelBase

    Public Event GridNeedsUpdate()

    ''' <summary>
    ''' Leaves every property at its default: FoodSubcategoryId 0, Description Nothing and no root
    ''' screen.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>The node of that food subcategory in the tree of the root screen.</summary>
    Public Sub New(FoodSubcategoryModel As Model.FoodSubcategory, RootViewModel As ViewModelBase)
        ' The model is stored in a property typed Object, so readers must cast it back to
        ' Model.FoodSubcategory.
        Me.FoodSubcategoryModel = FoodSubcategoryModel
        Me.RootViewModel = RootViewModel
        ' A Nothing model is still stored, but FoodSubcategoryId stays 0 and Description stays
        ' Nothing.
        If FoodSubcategoryModel IsNot Nothing Then
            FoodSubcategoryId = FoodSubcategoryModel.ID
            Description = FoodSubcategoryModel.Description
        End If
    End Sub

    ''' <summary>The screen whose tree holds the node.</summary>
    Public Property RootViewModel As ViewModelBase
        ''' <summary>
        ''' Holds the same definition type as SurveySubcategoryDefinitions, kept as a separate list
        ''' for inventory definitions.
        ''' </summary>
        Public Property InventorySubcategoryDefinitions As List(Of MinimumInventoryFoodSubcategoryTreeNodeDefinition)

        Public Property FoodSubcategoryId As Integer

        Public Property Description As String

        Public Property SurveySubcategoryDefinitions As List(Of MinimumInventoryFoodSubcategoryTreeNodeDefinition)

        Public Property IsLoading As Boolean

        Public Property IsCalculateNTEByPackageType As Boolean

        Public Property VendorMinimumInventoryId As Integer

        Public Property PeerGroupId As Integer

        Public Property SurveyDefinitionTypes As List(Of Object)

        Public Property SelectedSurveyDefinitionType As Object

        Public Property FoodSubcategoryModel As Object

        Public Property MinimumStockingTypes As List(Of Object)

        Public Property SelectedMinimumStockingType As Object

        Public Property MinimumStockingRequirementlkPackageTypeID As Integer

        Public Property InventoryDefinitionTypes As List(Of Object)

        Public Property SelectedInventoryDefinitionType As Object

        Public Property InventoryDefinitionType As Object

        Public Property SurveyDefinitionType As Object

        Public Property IsCategoryMinimum As Boolean
End Class
