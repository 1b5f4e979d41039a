<Collection("DataServices")>
Public Class FoodBasketAndTierTests

    Private ReadOnly m_Client As FoodBasketAndTierClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of FoodBasketAndTierClient)()
    End Sub

    <Fact>
    Public Sub SavingABasketReplacesItsDetailsAndDefaultTiersAreLeftOutOnRequest()
        Assert.Equal(1, m_Client.DetailCountAfterSavingTwice())
        Assert.Equal({True, False}, m_Client.TierFoundWithAndWithoutDefaults())
    End Sub

End Class

''' <summary>The food basket and pricing tier calls of the tests, made in the client's domain.</summary>
Public Class FoodBasketAndTierClient
    Inherits MarshalByRefObject

    ''' <summary>Saves a basket with two details, then again with one; the details kept for it.</summary>
    Public Function DetailCountAfterSavingTwice() As Integer
        Dim basket As New FoodBasket With {.StartDate = Date.Today}
        basket.FoodBasketDetails.AddRange({New FoodBasketDetail With {.Quantity = 1}, New FoodBasketDetail With {.Quantity = 2}})
        basket = basket.Save()
        basket.FoodBasketDetails = New List(Of FoodBasketDetail) From {New FoodBasketDetail With {.Quantity = 3}}
        basket.Save()
        Return DataServicesFactory.GetVendorDataservice().GetAllFoodBasketDetailsByFoodBasket(basket.ID).Count
    End Function

    ''' <summary>Whether a saved default tier is among all tiers, with and without defaults.</summary>
    Public Function TierFoundWithAndWithoutDefaults() As Boolean()
        Dim tier As New FoodSubcategoryPricingTier With {.FoodSubcategoryID = 4711, .IsDefault = True, .TierName = "Default"}
        FoodSubcategoryPricingTier.SavePricingTier(tier)
        Dim id = FoodSubcategoryPricingTier.GetPricingTiersBySubcatID(4711).Single().ID
        Return {FoodSubcategoryPricingTier.GetAllPricingTiers(True).Any(Function(t) t.ID = id), FoodSubcategoryPricingTier.GetAllPricingTiers(False).Any(Function(t) t.ID = id)}
    End Function
End Class
