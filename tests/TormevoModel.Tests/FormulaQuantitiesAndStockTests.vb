''' <summary>
''' Quantities read as numbers by Vendor Food Instrument Generation and Return Formula, and the formula
''' wizard's stock of the agency's clinics; an issued formula line's cans and unit; through the model's
''' business objects against the stand-in.
''' </summary>
<Collection("DataServices")>
Public Class FormulaQuantitiesAndStockTests

    Private ReadOnly m_Client As FormulaQuantitiesAndStockClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of FormulaQuantitiesAndStockClient)()
    End Sub

    <Fact>
    Public Sub AVendorPackagesMilkAndReturnedFormulaCansAreReadAsNumbers()
        Assert.Equal("4|8", m_Client.PackageMilkAndFormulaCans())
    End Sub

    <Fact>
    Public Sub FormulaReturnedAtTheClinicIsItsStockAndListedAmongTheAgencysClinics()
        Assert.Equal("5|Denver Central Clinic 5", m_Client.ReturnFormulaAndReadStock(54001))
    End Sub

    <Fact>
    Public Sub AnIssuedFormulaLineShowsItsCansWithACanUnit()
        Assert.Equal("3.5 Can", m_Client.IssueFormulaAndReadFIDetailsLine(58003))
    End Sub

End Class

''' <summary>The calls of FormulaQuantitiesAndStockTests, made in the client's domain.</summary>
Public Class FormulaQuantitiesAndStockClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' As Vendor Food Instrument Generation does for the first standard package: each food's line quantity from its
    ''' subcategory, the milk summed as numbers (CalculateMilkSubstitution); as Return Formula does, 806 ounces of the seeded
    ''' formula as whole cans. Answers both.
    ''' </summary>
    Public Function PackageMilkAndFormulaCans() As String
        Dim package = DataServicesFactory.GetFoodDataService().GetManualTemplate(FoodIssuance.GetStandardPackageTypes().First().ID)
        Dim milk = Food.GetDefaultFoodPrescription(package.FoodClassificationID.Value).Where(Function(f) f.GetFoodSubcategory().IsMilk).
            Sum(Function(f) CDec(f.GetFoodSubcategory().GetQuantityStringbyCategoryCodeForPrescription(f.InitialQuantity)))
        Dim formula = FoodSubcategory.GetFoodSubcategory(4105)
        Return milk & "|" & New Tuple(Of FoodSubcategory, Integer)(formula, CInt(formula.GetQuantityStringbyCategoryCode(806, Date.Today, Date.Now))).Item2
    End Function

    ''' <summary>
    ''' Return Formula of a new formula at clinic 1 (its product and item made, the cans put in the clinic's warehouse); then, as
    ''' the formula wizard reads them, the clinic's stock of the subcategory's product and each clinic's stock in the agency.
    ''' </summary>
    Public Function ReturnFormulaAndReadStock(Seed As Integer) As String
        Dim formula As New FoodSubcategory With {.Description = "Formula " & Seed, .IsFormula = True}
        formula.SaveFoodSubcategory()
        Dim product As New Product With {.Name = formula.Description, .Active = True, .FoodSubcategoryID = formula.ID}
        product.Save()
        Dim item As New Item With {.Name = formula.Description, .ProductID = product.ID, .Product = product}
        item.Save()
        Warehouse.GetWarehouseByClinicID(1).FormulaReturn(product.ID, item.ID, 5)
        Dim stocked = formula.GetAssociatedProduct()
        Return Warehouse.GetWarehouseByClinicID(1).ProductInventories.Single(Function(p) p.ProductID = stocked.ID).QuantityOnHand & "|" &
            String.Join(",", Warehouse.GetWarehouseByLocalAgencyID(1).GetProductInventoriesForAllClinicsByProductID(stocked.ID).Select(Function(p) p.Warehouse.Clinic.ClinicName & " " & p.QuantityOnHand))
    End Function

    ''' <summary>
    ''' An instrument issued to the family with 364 fluid ounces of the seeded formula (104 per can), read back as
    ''' FI details reads a line (FoodInstrumentDetailVM: the subcategory from the cache, quantity and unit): "quantity unit".
    ''' </summary>
    Public Function IssueFormulaAndReadFIDetailsLine(FamilyID As Integer) As String
        Dim instrument As New FoodInstrument With {.FamilyID = FamilyID, .ClinicID = 1, .ctFICreationStatusID = FoodInstrumentCreationStatus.Created}
        instrument.FoodInstrumentDetails.Add(New FoodInstrumentDetail With {.FoodSubcategoryID = 4105, .Quantity = 364})
        Dim issued = FoodInstrument.IssueFoodInstruments(New List(Of FoodInstrument) From {instrument}, 0D, False).Single()
        Dim line = FoodInstrumentDetail.GetFoodInstrumentDetailsByFoodInstrument(issued.ID).Single()
        Dim subcategory = Cache.RetrieveFromList(Of FoodSubcategory)(0, line.FoodSubcategoryID)
        Return subcategory.GetQuantityStringbyCategoryCode(line.Quantity, Date.Today, Date.Now) & " " & subcategory.GetUnitOfMeasureByCategoryCode()
    End Function

End Class
