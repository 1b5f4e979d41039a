''' <summary>
''' Prepare Food Instruments' Issue issues the formula wizard's local-inventory voucher, takes its cans out of the
''' clinic's stock and leaves the month's instrument the rest of the formula; with the setting on, the wizard's
''' formula-warehouse voucher of a later month is issued with its order and its cans stay out of the clinic's stock; through
''' the model's business objects against the stand-in.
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

    ''' <summary>
    ''' The setting saved on; six cans returned, one issued on the local page for month 1 and two ordered of the warehouse for
    ''' month 2: four instruments numbered and stored, each month's instrument holds 364 fl oz less its wizard's cans, the
    ''' warehouse voucher's order is stored with its 208 fl oz, and only the local can leaves the stock.
    ''' </summary>
    <Fact>
    Public Sub TheWarehouseVoucherIsIssuedWithItsOrderAndItsCansStayOutOfTheStock()
        Assert.Equal("True setting|4 numbered and stored|month 1 Milk-based infant formula 260|month 2 Milk-based infant formula 156|local Milk-based infant formula 104|warehouse Milk-based infant formula 208, order stored 208|1 left the stock", m_Client.IssueWithFormulaWarehouseVoucher(Returned:=6, Local:=1, Ordered:=2))
    End Sub

End Class

''' <summary>The calls of FormulaWizardIssuanceTests, made in the client's domain.</summary>
Public Class FormulaWizardIssuanceClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Issue, as the page does, the family's first month less the wizard's cans and the wizard's local-inventory voucher and
    ''' cans (CreateFormulaWizardChanges, CreateProductFromInventory); then signed as the print-and-sign popup does. Answers
    ''' how many instruments were numbered and read back by serial number, the formula of each, the stock the return and the
    ''' issue left and the month's formula as prescribed (what a Cancel shows again); then an issue of one can more than is
    ''' left, and whether it was refused, with the family's instruments counted after it.
    ''' </summary>
    Public Function IssueWithLocalInventoryVoucher(Returned As Integer, Requested As Integer) As String
        Dim formula As FoodSubcategory = Nothing, product As Product = Nothing, item As Item = Nothing, before As Integer
        Dim family = SaveFamilyWithCansInStock("Wizard59", Returned, formula, product, item, before)
        Dim day As New FamilyIssuanceDay(FoodIssuance.GetFamilyIssuanceDays(family.ID)(0).IssuanceDay)
        Dim first, last As Date
        day.DetermineCurrentMonthIssuanceDays(first, last)

        Dim parameter As New FoodIssuanceParameter With {.ClinicID = 1}
        Dim prescribed = AddMonth(parameter, family, formula, first, last, Requested)
        AddLocalInventoryVoucher(parameter, family, formula, product, item, first, last, Requested)
        Dim result = IssueAndSign(parameter, family.ID)

        Dim lacking As New FoodIssuanceParameter With {.ClinicID = 1}
        lacking.FoodInstrumentsNormal.Add(New FoodInstrument With {.FamilyID = family.ID, .ClinicID = 1, .FirstUseDate = first, .LastUseDate = last, .IssuedDate = Date.Now, .ctFICreationStatusID = Lookup.FICreationStatusEnum.Issued})
        lacking.ProductIssuanceLocalInventory.Add(New ProductInventoryTransportObject With {.ProductID = product.ID, .ItemID = item.ID, .Quantity = before + Returned - Requested + 1, .TransactionType = TransactionTypes.FoodLocalIssuance})
        Dim refused = FoodIssuanceParameter.ReplacementIssuance(1, New List(Of FoodIssuanceParameter) From {lacking}).Single()

        Return Stored(result) & " numbered and stored|regular " & FormulaOf(result.IssuedFoodInstruments.Single(), formula) & "|voucher " & FormulaOf(result.IssuedLocalInventoryFoodInstruments.Single(), formula) & "|" &
            (OnHand(product) - before) & " on hand|" & prescribed & " on Cancel|" &
            If(refused.FormulaInsufficient, "insufficient", "issued") & " beyond the stock, " & FoodIssuance.GetFoodInstrumentsByFamily(family.ID, False).Count & " of the family's"
    End Function

    ''' <summary>
    ''' System Settings saves 'Can issue from formula warehouse' on and it is read back. Issue, as the page does, two
    ''' months (issued every 2 months), each less its wizard's cans: the local page's cans on month 1's local-inventory voucher,
    ''' the warehouse page's cans for month 2 on its formula-warehouse voucher with the voucher's formula order
    ''' (CreateFormulaWizardChanges, CreateFormulaOrder); then all signed as the print-and-sign popup lists them. Answers the
    ''' setting read back, how many instruments were numbered and read back by serial number, the formula of each, whether the
    ''' order was stored for the warehouse voucher and its lines, and how many cans left the stock.
    ''' </summary>
    Public Function IssueWithFormulaWarehouseVoucher(Returned As Integer, Local As Integer, Ordered As Integer) As String
        SystemConfiguration.Current.CanIssueFromFormulaWarehouse = True
        SystemConfiguration.Current.Save()
        Dim setting = DataServicesFactory.GetCommonDataservice().GetSystemConfiguration().CanIssueFromFormulaWarehouse
        Dim formula As FoodSubcategory = Nothing, product As Product = Nothing, item As Item = Nothing, before As Integer
        Dim family = SaveFamilyWithCansInStock("Wizard64", Returned, formula, product, item, before)
        Dim day As New FamilyIssuanceDay(FoodIssuance.GetFamilyIssuanceDays(family.ID)(0).IssuanceDay)
        Dim first, last As Date
        day.DetermineCurrentMonthIssuanceDays(first, last)
        Dim second = day.GetNextFoodIssuanceAggregationDates(first, last)

        Dim parameter As New FoodIssuanceParameter With {.ClinicID = 1}
        AddMonth(parameter, family, formula, first, last, Local)
        AddMonth(parameter, family, formula, second.Item1, second.Item2, Ordered)
        AddLocalInventoryVoucher(parameter, family, formula, product, item, first, last, Local)
        parameter.FoodInstrumentsFormulaWarehouse.Add(Voucher(family, formula, second.Item1, second.Item2, Ordered))
        parameter.FormulaOrderFormulaWarehouse.Add(New FormulaOrder(parameter.FoodInstrumentsFormulaWarehouse.Single(), family.ID))
        Dim result = IssueAndSign(parameter, family.ID)

        Dim fromWarehouse = result.IssuedFormulaWarehouseFoodInstruments.Single(), order = parameter.FormulaOrderFormulaWarehouse.Single()
        Return setting & " setting|" & Stored(result) & " numbered and stored|month 1 " & FormulaOf(result.IssuedFoodInstruments(0), formula) & "|month 2 " & FormulaOf(result.IssuedFoodInstruments(1), formula) &
            "|local " & FormulaOf(result.IssuedLocalInventoryFoodInstruments.Single(), formula) & "|warehouse " & FormulaOf(fromWarehouse, formula) & ", order " &
            If(order.ID > 0 AndAlso order.FoodInstrumentID = fromWarehouse.ID, "stored ", "not stored ") & String.Join(", ", order.FormulaOrderDetails.Select(Function(d) d.Quantity)) & "|" &
            (before + Returned - OnHand(product)) & " left the stock"
    End Function

    ''' <summary>
    ''' A breastfeeding woman and her infant (package 12: milk-based formula 364 fl oz), certified, their issuance day the 1st;
    ''' the formula's cans returned to clinic 1's stock as Return Formula does (its product and item made when missing).
    ''' Answers the family, the formula, its product and item, and the stock of it before the return.
    ''' </summary>
    Private Shared Function SaveFamilyWithCansInStock(LastName As String, Returned As Integer, ByRef Formula As FoodSubcategory, ByRef Product As Product, ByRef Item As Item, ByRef Before As Integer) As Family
        Dim members As New List(Of Individual) From {
            New Woman With {.FirstName = "Wanda", .LastName = LastName, .DateOfBirth = #1995-03-04#, .IsWoman = True, .WicCategory = WicCategory.Breastfeeding},
            New Child With {.FirstName = "Ivo", .LastName = LastName, .DateOfBirth = Date.Today.AddDays(-40), .IsChild = True, .WicCategory = WicCategory.Infant}}
        Dim family = Tormevo.Model.Family.GetFamily(MonthEndCountAndParticipationsClient.SaveCertifiedFamily(members, {2, 12}).ID)
        family.IssuanceDay = 1
        family.UpdateFamilyIssuanceDay(False)

        Formula = FoodSubcategory.GetFoodSubcategory(4105)
        Product = FoodIssuance.GetProductbyFoodSubcategoryID(Formula.ID)
        If Product Is Nothing Then
            Product = New Product With {.Name = Formula.Description, .Active = True, .FoodSubcategoryID = Formula.ID}
            Product.Save()
        End If
        Item = Tormevo.Model.Item.GetItems(Product.ID).FirstOrDefault()
        If Item Is Nothing Then
            Item = New Item With {.Name = Formula.Description, .ProductID = Product.ID, .Product = Product}
            Item.Save()
        End If
        Before = OnHand(Product)
        Warehouse.GetWarehouseByClinicID(1).FormulaReturn(Product.ID, Item.ID, Returned)
        Return family
    End Function

    ''' <summary>
    ''' The month's regular instrument less the wizard's cans of the formula (FoodInstrumentIssuancePreviewHelper.OnFormulaWizardUpdate)
    ''' and its members' participations, put on the issuance's parameter; answers the month's formula as prescribed.
    ''' </summary>
    Private Shared Function AddMonth(Parameter As FoodIssuanceParameter, Family As Family, Formula As FoodSubcategory, First As Date, Last As Date, Cans As Integer) As Integer
        Dim issued = FoodIssuance.GetEligibleFoodInstrumentIssuanceMembers(Family)
        Dim prescriptions = FoodPrescription.GetFoodPrescriptions(issued.Select(Function(m) m.Individual.ID).ToList(), New List(Of Date) From {First})
        Dim foods = FoodIssuance.AggregateMonthlyFoodPrescriptions(issued, prescriptions, First, False)
        Dim month = FoodIssuance.DeductFormulaWizardIssuance(foods, {Tuple.Create(Formula, Cans)}, First, Date.Now)
        Dim monthID = ParticipationMonth.GetParticipationMonth(Last).ID
        Parameter.FoodInstrumentsNormal.Add(New FoodInstrument With {.FamilyID = Family.ID, .ClinicID = 1, .FirstUseDate = First, .LastUseDate = Last, .IssuedDate = Date.Now,
            .PrintName = Family.ParentGuardian1.FullName, .ctFICreationStatusID = Lookup.FICreationStatusEnum.Issued,
            .FoodInstrumentDetails = month.Select(Function(a) New FoodInstrumentDetail With {.FoodSubcategoryID = a.FoodSubCategory.ID, .Quantity = a.Quantity}).ToList()})
        Parameter.ParticipationsTemporaryStorage.AddRange(issued.Select(Function(m) New DelayedSignatureParticipation With {.OperationalParticipationMonthID = monthID,
            .ParticipationMonthID = monthID, .IndividualID = m.Individual.ID, .ClinicID = 1, .FoodClassificationID = m.RetrieveFoodPrescription(First).FoodClassificationID}))
        Return foods.Where(Function(a) a.FoodSubCategory.ID = Formula.ID).Sum(Function(a) a.Quantity)
    End Function

    ''' <summary>The wizard's local-inventory voucher and its cans out of the clinic's stock (CreateProductFromInventory), put on the parameter.</summary>
    Private Shared Sub AddLocalInventoryVoucher(Parameter As FoodIssuanceParameter, Family As Family, Formula As FoodSubcategory, Product As Product, Item As Item, First As Date, Last As Date, Cans As Integer)
        Parameter.FoodInstrumentsLocalInventory.Add(Voucher(Family, Formula, First, Last, Cans))
        Parameter.ProductIssuanceLocalInventory.Add(New ProductInventoryTransportObject With {.ProductID = Product.ID, .ItemID = Item.ID, .Quantity = Cans, .TransactionType = TransactionTypes.FoodLocalIssuance})
    End Sub

    ''' <summary>The wizard's voucher of the formula's cans for the month, in fl oz as of its first day (CreateInfantSpecialFormulaFoodInstrument).</summary>
    Private Shared Function Voucher(Family As Family, Formula As FoodSubcategory, First As Date, Last As Date, Cans As Integer) As FoodInstrument
        Return New FoodInstrument With {.FamilyID = Family.ID, .ClinicID = 1, .FirstUseDate = First, .LastUseDate = Last, .IssuedDate = Date.Now,
            .PrintName = Family.ParentGuardian1.FullName, .ctFICreationStatusID = 1,
            .FoodInstrumentDetails = New List(Of FoodInstrumentDetail) From {New FoodInstrumentDetail With {.FoodSubcategoryID = Formula.ID, .Quantity = CInt(Formula.ConvertToOunces(Cans, First, Date.Now))}}}
    End Function

    ''' <summary>Issues the parameter as the page's Issue does; its instruments, all listed in the print-and-sign popup, signed as the popup does.</summary>
    Private Shared Function IssueAndSign(Parameter As FoodIssuanceParameter, FamilyID As Integer) As FoodIssuanceReturnObject
        Dim result = FoodIssuanceParameter.ReplacementIssuance(1, New List(Of FoodIssuanceParameter) From {Parameter}).Single()
        Dim signature As New Signature With {.LocalFilePath = "Signature_" & FamilyID & ".png", .DateTimeCaptured = Date.Now}
        signature.Save()
        FoodIssuance.SignFoodInstruments(signature.ID, Instruments(result), Parameter.ParticipationsTemporaryStorage)
        Return result
    End Function

    ''' <summary>The issued instruments: regular, local-inventory and formula-warehouse.</summary>
    Private Shared Function Instruments(Result As FoodIssuanceReturnObject) As List(Of FoodInstrument)
        Return Result.IssuedFoodInstruments.Concat(Result.IssuedLocalInventoryFoodInstruments).Concat(Result.IssuedFormulaWarehouseFoodInstruments).ToList()
    End Function

    ''' <summary>How many of the issued instruments are numbered and read back by their serial numbers.</summary>
    Private Shared Function Stored(Result As FoodIssuanceReturnObject) As Integer
        Return Instruments(Result).Where(Function(fi) fi.SerialNumber > 0 AndAlso FoodInstrument.GetFoodInstrumentBySerialNumber(CLng(fi.SerialNumber))?.ID = fi.ID).Count()
    End Function

    ''' <summary>The instrument's stored lines of the formula: "description quantity".</summary>
    Private Shared Function FormulaOf(Instrument As FoodInstrument, Formula As FoodSubcategory) As String
        Return String.Join(", ", FoodInstrumentDetail.GetFoodInstrumentDetailsByFoodInstrument(Instrument.ID).Where(Function(d) d.FoodSubcategoryID = Formula.ID).Select(Function(d) Formula.Description & " " & d.Quantity))
    End Function

    ''' <summary>Clinic 1's stock of the product.</summary>
    Private Shared Function OnHand(Product As Product) As Integer
        Return Warehouse.GetWarehouseByClinicID(1).ProductInventories.Where(Function(p) p.ProductID = Product.ID).Sum(Function(p) p.QuantityOnHand)
    End Function

End Class
