''' <summary>
''' Issue 59: Prepare Food Instruments' Issue issues the formula wizard's local-inventory voucher, takes its cans out of the
''' clinic's stock and leaves the month's instrument the rest of the formula, through the model's business objects against
''' the stand-in.
''' </summary>
<Collection("DataServices")>
Public Class FormulaWizardIssuanceTests

    Private ReadOnly m_Client As FormulaWizardIssuanceClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of FormulaWizardIssuanceClient)()
    End Sub

    ''' <summary>
    ''' Six cans returned, three issued on the wizard's voucher: both instruments numbered and stored, the month's instrument
    ''' holds 364 - 312 fl oz, three cans left; a Cancel leaves the month as prescribed; an issue of more cans than are left
    ''' reports FormulaInsufficient and issues nothing.
    ''' </summary>
    <Fact>
    Public Sub TheWizardsVoucherIsIssuedAndItsCansLeaveTheStock()
        Assert.Equal("2 numbered and stored|regular Milk-based infant formula 52|voucher Milk-based infant formula 312|3 on hand|364 on Cancel|insufficient beyond the stock, 2 of the family's", m_Client.IssueWithLocalInventoryVoucher(Returned:=6, Requested:=3))
    End Sub

End Class

''' <summary>The calls of FormulaWizardIssuanceTests, made in the client's domain.</summary>
Public Class FormulaWizardIssuanceClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' A breastfeeding woman and her infant (package 12: milk-based formula 364 fl oz), certified; the formula's cans returned
    ''' to clinic 1's stock as Return Formula does (its product and item made when missing). Issue, as the page does: the
    ''' month's regular instrument, less the wizard's cans (FoodInstrumentIssuancePreviewHelper.OnFormulaWizardUpdate), and
    ''' the wizard's local-inventory voucher and cans as CreateFormulaWizardChanges and
    ''' CreateProductFromInventory put them on the issuance's parameter; then signed as the print-and-sign popup does.
    ''' Answers how many instruments were numbered and read back by serial number, the formula of each, the stock and the
    ''' month's formula as prescribed (what a Cancel shows again); then an issue of one can more than is left, and whether it
    ''' was refused, with the family's instruments counted after it.
    ''' </summary>
    Public Function IssueWithLocalInventoryVoucher(Returned As Integer, Requested As Integer) As String
        Dim members As New List(Of Individual) From {
            New Woman With {.FirstName = "Wanda", .LastName = "Wizard59", .DateOfBirth = #1995-03-04#, .IsWoman = True, .WicCategory = WicCategory.Breastfeeding},
            New Child With {.FirstName = "Ivo", .LastName = "Wizard59", .DateOfBirth = Date.Today.AddDays(-40), .IsChild = True, .WicCategory = WicCategory.Infant}}
        Dim family = Tormevo.Model.Family.GetFamily(MonthEndCountAndParticipationsClient.SaveCertifiedFamily(members, {2, 12}).ID)
        family.IssuanceDay = 1
        family.UpdateFamilyIssuanceDay(False)

        Dim formula = FoodSubcategory.GetFoodSubcategory(4105)
        Dim product = FoodIssuance.GetProductbyFoodSubcategoryID(formula.ID)
        If product Is Nothing Then
            product = New Product With {.Name = formula.Description, .Active = True, .FoodSubcategoryID = formula.ID}
            product.Save()
        End If
        Dim item = Tormevo.Model.Item.GetItems(product.ID).FirstOrDefault()
        If item Is Nothing Then
            item = New Item With {.Name = formula.Description, .ProductID = product.ID, .Product = product}
            item.Save()
        End If
        Warehouse.GetWarehouseByClinicID(1).FormulaReturn(product.ID, item.ID, Returned)

        Dim day As New FamilyIssuanceDay(FoodIssuance.GetFamilyIssuanceDays(family.ID)(0).IssuanceDay)
        Dim first, last As Date
        day.DetermineCurrentMonthIssuanceDays(first, last)
        Dim issued = FoodIssuance.GetEligibleFoodInstrumentIssuanceMembers(family)
        Dim prescriptions = FoodPrescription.GetFoodPrescriptions(issued.Select(Function(m) m.Individual.ID).ToList(), New List(Of Date) From {first})
        Dim foods = FoodIssuance.AggregateMonthlyFoodPrescriptions(issued, prescriptions, first, False)
        Dim month = FoodIssuance.DeductFormulaWizardIssuance(foods, {Tuple.Create(formula, Requested)}, first, Date.Now)
        Dim monthID = ParticipationMonth.GetParticipationMonth(last).ID

        Dim parameter As New FoodIssuanceParameter With {.ClinicID = 1}
        parameter.FoodInstrumentsNormal.Add(New FoodInstrument With {.FamilyID = family.ID, .ClinicID = 1, .FirstUseDate = first, .LastUseDate = last, .IssuedDate = Date.Now,
            .PrintName = family.ParentGuardian1.FullName, .ctFICreationStatusID = Lookup.FICreationStatusEnum.Issued,
            .FoodInstrumentDetails = month.Select(Function(a) New FoodInstrumentDetail With {.FoodSubcategoryID = a.FoodSubCategory.ID, .Quantity = a.Quantity}).ToList()})
        parameter.FoodInstrumentsLocalInventory.Add(New FoodInstrument With {.FamilyID = family.ID, .ClinicID = 1, .FirstUseDate = first, .LastUseDate = last, .IssuedDate = Date.Now,
            .PrintName = family.ParentGuardian1.FullName, .ctFICreationStatusID = 1,
            .FoodInstrumentDetails = New List(Of FoodInstrumentDetail) From {New FoodInstrumentDetail With {.FoodSubcategoryID = formula.ID, .Quantity = CInt(formula.ConvertToOunces(Requested, first, Date.Now))}}})
        parameter.ProductIssuanceLocalInventory.Add(New ProductInventoryTransportObject With {.ProductID = product.ID, .ItemID = item.ID, .Quantity = Requested, .TransactionType = TransactionTypes.FoodLocalIssuance})
        parameter.ParticipationsTemporaryStorage.AddRange(issued.Select(Function(m) New DelayedSignatureParticipation With {.OperationalParticipationMonthID = monthID,
            .ParticipationMonthID = monthID, .IndividualID = m.Individual.ID, .ClinicID = 1, .FoodClassificationID = m.RetrieveFoodPrescription(first).FoodClassificationID}))

        Dim result = FoodIssuanceParameter.ReplacementIssuance(1, New List(Of FoodIssuanceParameter) From {parameter}).Single()
        Dim instruments = result.IssuedFoodInstruments.Concat(result.IssuedLocalInventoryFoodInstruments).ToList()
        Dim signature As New Signature With {.LocalFilePath = "Signature_" & family.ID & ".png", .DateTimeCaptured = Date.Now}
        signature.Save()
        FoodIssuance.SignFoodInstruments(signature.ID, instruments, parameter.ParticipationsTemporaryStorage)

        Dim lacking As New FoodIssuanceParameter With {.ClinicID = 1}
        lacking.FoodInstrumentsNormal.Add(New FoodInstrument With {.FamilyID = family.ID, .ClinicID = 1, .FirstUseDate = first, .LastUseDate = last, .IssuedDate = Date.Now, .ctFICreationStatusID = Lookup.FICreationStatusEnum.Issued})
        lacking.ProductIssuanceLocalInventory.Add(New ProductInventoryTransportObject With {.ProductID = product.ID, .ItemID = item.ID, .Quantity = Returned - Requested + 1, .TransactionType = TransactionTypes.FoodLocalIssuance})
        Dim refused = FoodIssuanceParameter.ReplacementIssuance(1, New List(Of FoodIssuanceParameter) From {lacking}).Single()

        Dim stored = instruments.Where(Function(fi) fi.SerialNumber > 0 AndAlso FoodInstrument.GetFoodInstrumentBySerialNumber(CLng(fi.SerialNumber))?.ID = fi.ID).Count()
        Dim formulaOf = Function(fi As FoodInstrument) String.Join(", ", FoodInstrumentDetail.GetFoodInstrumentDetailsByFoodInstrument(fi.ID).Where(Function(d) d.FoodSubcategoryID = formula.ID).Select(Function(d) formula.Description & " " & d.Quantity))
        Return stored & " numbered and stored|regular " & formulaOf(result.IssuedFoodInstruments.Single()) & "|voucher " & formulaOf(result.IssuedLocalInventoryFoodInstruments.Single()) & "|" &
            Warehouse.GetWarehouseByClinicID(1).ProductInventories.Single(Function(p) p.ProductID = product.ID).QuantityOnHand & " on hand|" &
            foods.Where(Function(a) a.FoodSubCategory.ID = formula.ID).Sum(Function(a) a.Quantity) & " on Cancel|" &
            If(refused.FormulaInsufficient, "insufficient", "issued") & " beyond the stock, " & FoodIssuance.GetFoodInstrumentsByFamily(family.ID, False).Count & " of the family's"
    End Function

End Class
