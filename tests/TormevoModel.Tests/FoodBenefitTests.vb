''' <summary>
''' Checks pure model calculations with no data-services fixture: formula unit conversions and
''' quantity strings on FoodSubcategory, plus two FoodIssuance helpers that merge formula into
''' aggregations and group delayed-signature instruments by individual. Each fact builds its own
''' objects, so they share no state.
''' </summary>
Public Class FoodBenefitTests

    <Fact>
    Public Sub FormulaConvertsBetweenOuncesAndCansAndShowsInCans()
        Dim formula As New FoodSubcategory With {.IsFormula = True, .ReconstitutedFluidOuncesPerCan = 26D}
        ' With 26 fluid ounces per can, 2 cans convert to 2 × 26 = 52 ounces.
        Assert.Equal(52D, formula.ConvertToOunces(2D, Date.Today, Date.Now))
        ' The reverse conversion: 78 ounces divided by 26 gives 3 cans, and the quantity string
        ' shows that can count.
        Assert.Equal(3D, formula.ConvertToCans(78D, Date.Today, Date.Now))
        Assert.Equal("3", formula.GetQuantityStringbyCategoryCode(78D, Date.Today, Date.Now))
        ' A subcategory without formula settings is expected to convert to 0 cans.
        Assert.Equal(0D, New FoodSubcategory().ConvertToCans(78D, Date.Today, Date.Now))
        ' Any fraction rounds up, so 3.01 becomes 4.
        Assert.Equal(4, FoodSubcategory.RoundUp(3.01D))
    End Sub

    <Fact>
    Public Sub PrescriptionQuantityShowsCashValueInDollarsAndOthersWithoutTheirUnit()
        ' A cash-value quantity of 850 is expected to display as dollars, "8.50".
        Assert.Equal("8.50", New FoodSubcategory With {.IsFruitAndVegetablesCashValue = True}.GetQuantityStringbyCategoryCodeForPrescription(850D))
        Assert.Equal("1.5", New FoodSubcategory With {.UnitOfMeasure = New Lookup.UnitOfMeasure With {.Name = "gal"}}.GetQuantityStringbyCategoryCodeForPrescription(1.5D))
    End Sub

    <Fact>
    Public Sub FormulaIsAddedToItsSubcategorysAggregationOrAsANewOne()
        Dim formula As New FoodSubcategory With {.ID = 7, .IsFormula = True, .ReconstitutedFluidOuncesPerCan = 26D}
        Dim aggregations As New List(Of FoodIssuanceAggregation)
        FoodIssuance.AddFormulaToFamilyIssuanceAggregations(aggregations, Date.Today, Date.Now, New FoodPrescriptionDetail With {.FoodSubcategory = formula, .Quantity = 52}, False, 1D)
        ' Same subcategory ID, so the test expects no second aggregation; 52 plus 52 × 0.5 gives
        ' the asserted 78.
        FoodIssuance.AddFormulaToFamilyIssuanceAggregations(aggregations, Date.Today, Date.Now, New FoodPrescriptionDetail With {.FoodSubcategory = formula, .Quantity = 52}, False, 0.5D)
        Assert.Single(aggregations)
        Assert.Equal(78, aggregations(0).Quantity)
    End Sub

    <Fact>
    Public Sub DelayedSignatureFoodInstrumentsAreGroupedByIndividualOnce()
        Dim ann As New Individual With {.ID = 1}, bob As New Individual With {.ID = 2}
        Dim fi As New FoodInstrument With {.ID = 10}
        Dim forAnn = New DelayedSignatureFoodInstrumentParticipation With {.FoodInstrument = fi, .DelayedSignatureParticipation = New DelayedSignatureParticipation With {.IndividualID = 1}}
        ' forAnn is passed twice and bob has no participation, yet one entry holding fi once is
        ' expected.
        Dim result = FoodIssuance.CreateFoodInstrumentsForEachFamilyAggregation({ann, bob}, {forAnn, forAnn})
        Assert.Single(result)
        Assert.Same(ann, result(0).Item1)
        Assert.Equal({fi}, result(0).Item2)
    End Sub

End Class
