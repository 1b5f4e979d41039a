Namespace Tormevo.Model

    ''' <summary>
    ''' Food classification record, as the view models read it.
    ''' </summary>
    Public Class FoodClassification
        Inherits ModelBase

        Public Property IsFoodPackageVII As Boolean
        Public Property IsOnePointFive As Boolean
        ''' <summary>
        ''' These three IDs are the keys that the lookup properties below match on; changing one
        ''' changes what the matching property returns on its next read.
        ''' </summary>
        Public Property ctFoodAgeCategoryID As Integer
        Public Property ctFormulaGivenAmountID As Integer
        Public Property ctWicCategoryID As Integer
        Public Property IsMotherOfMultiples As Boolean

        ''' <summary>The lookup rows the classification's IDs name, from the configuration.</summary>
        Public ReadOnly Property WICCategory As Lookup.WICCategory
            Get
                ' Scans Configuration.Current on every read, with no caching; FirstOrDefault gives
                ' Nothing when no row has the ID, so callers must check before using the row.
                Return Configuration.Current.WICCategories.FirstOrDefault(Function(c) c.ID = ctWicCategoryID)
            End Get
        End Property

        Public ReadOnly Property FoodAgeCategory As Lookup.FoodAgeCategory
            Get
                Return Configuration.Current.FoodAgeCategories.FirstOrDefault(Function(c) c.ID = ctFoodAgeCategoryID)
            End Get
        End Property

        ''' <summary>
        ''' Same pattern against the configuration's FormulaGivenAmount collection, keyed by
        ''' ctFormulaGivenAmountID.
        ''' </summary>
        Public ReadOnly Property FormulaGivenAmount As Lookup.FormulaGivenAmount
            Get
                Return Configuration.Current.FormulaGivenAmount.FirstOrDefault(Function(c) c.ID = ctFormulaGivenAmountID)
            End Get
        End Property

        ''' <summary>
        ''' Both shared reads go straight to a food data service taken from DataServicesFactory on
        ''' each call.
        ''' </summary>
        Public Shared Function GetByID(ID As Integer) As FoodClassification
            Return DataServicesFactory.GetFoodDataService().GetFoodClassificationByID(ID)
        End Function

        Public Shared Function GetAll() As List(Of FoodClassification)
            Return DataServicesFactory.GetFoodDataService().GetAllFoodClassifications()
        End Function

    End Class

End Namespace
