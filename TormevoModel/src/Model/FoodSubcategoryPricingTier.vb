Namespace Tormevo.Model

    ''' <summary>
    ''' Food subcategory pricing tier record, as the view models read it.
    ''' </summary>
    Public Class FoodSubcategoryPricingTier
        Inherits ModelBase

        Public Property Description As String
        Public Property DisplayOrder As Integer
        Public Property FoodSubcategoryID As Integer
        Public Property IsDefault As Boolean
        Public Property TierName As String

        ''' <summary>
        ''' Reads the tiers of one food subcategory from the food data service; nothing here filters
        ''' or orders them.
        ''' </summary>
        Public Shared Function GetPricingTiersBySubcatID(FoodSubcategoryID As Integer) As List(Of FoodSubcategoryPricingTier)
            Return DataServicesFactory.GetFoodDataService().GetPricingTiersBySubcatID(FoodSubcategoryID)
        End Function

        ''' <summary>Every pricing tier; the default tiers only when IncludeDefaults.</summary>
        Public Shared Function GetAllPricingTiers(IncludeDefaults As Boolean) As List(Of FoodSubcategoryPricingTier)
            Return DataServicesFactory.GetFoodDataService().GetAllPricingTiers(IncludeDefaults)
        End Function

        ''' <summary>
        ''' Wraps the tier in a one-element list so single and batch saves take the same path
        ''' through SavePricingTierList; returns that call's result.
        ''' </summary>
        Public Shared Function SavePricingTier(Tier As FoodSubcategoryPricingTier) As Boolean
            Return SavePricingTierList(New List(Of FoodSubcategoryPricingTier) From {Tier})
        End Function

        ''' <summary>
        ''' Sends the whole list to the food data service in one call and passes its Boolean back
        ''' unchanged.
        ''' </summary>
        Public Shared Function SavePricingTierList(Tiers As List(Of FoodSubcategoryPricingTier)) As Boolean
            Return DataServicesFactory.GetFoodDataService().SavePricingTiers(Tiers)
        End Function

        ''' <summary>
        ''' Only the tier's ID reaches the data service, so Tier must not be Nothing; its other
        ''' fields are ignored.
        ''' </summary>
        Public Shared Function DeletePricingTier(Tier As FoodSubcategoryPricingTier) As Boolean
            Return DataServicesFactory.GetFoodDataService().DeletePricingTier(Tier.ID)
        End Function

    End Class

End Namespace
