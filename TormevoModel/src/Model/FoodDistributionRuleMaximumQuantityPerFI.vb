Namespace Tormevo.Model

    ''' <summary>
    ''' The food distribution rule that caps how much of a food subcategory one food instrument holds.
    ''' </summary>
    Public Class FoodDistributionRuleMaximumQuantityPerFI
        Inherits ModelBase

        ''' <summary>The food subcategory the rule is for.</summary>
        Public Property FoodSubcategoryID As Integer
        ''' <summary>The cap (its MaximumQuantity).</summary>
        Public Property MaximumQuantityPerFI As Lookup.MaximumQuantityPerFI

        ''' <summary>Saves the rule (new when ID is 0); a new one takes its ID.</summary>
        Public Sub AddOrUpdate()
            ID = DataServicesFactory.GetFoodDataService().SaveFoodDistributionRuleMaximumQuantityPerFI(Me)
        End Sub

    End Class

End Namespace
