''' <summary>
''' A voided instrument reads back voided with its void, and compliance buy instruments are found by
''' the page's read-back to print; they are read back with their foods to print, through the model against
''' the data-services stand-in, as the pages take them; a redeemed one is offered to Compliance Buy
''' within a window on its redemption date.
''' </summary>
<Collection("DataServices")>
Public Class VoidAndComplianceBuyTests

    Private ReadOnly m_Client As VoidAndComplianceBuyClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VoidAndComplianceBuyClient)()
    End Sub

    <Fact>
    Public Sub AVoidedManualAndFamilyInstrumentReadBackVoidedWithTheirVoidAndOfferNoSecondVoid()
        Assert.Equal("Voided False True Damaged|Voided False True Damaged", m_Client.VoidManualAndFamilyInstruments(FamilyID:=5501, Reason:="Damaged"))
    End Sub

    <Fact>
    Public Sub ComplianceBuyInstrumentsOfTwoFictionalParticipantsAreFoundToPrint()
        Assert.Equal("Compliance Buyer55a 2|Compliance Buyer55b 2", m_Client.ComplianceBuysToPrint("CB55001", "CB55002"))
    End Sub

    <Fact>
    Public Sub ComplianceBuyInstrumentsOfTwoFictionalParticipantsPrintTheirFoods()
        Assert.Equal("Buyer58a: Whole milk 4 Gallon, Breakfast cereal 36 Ounce|Buyer58b: Whole milk 4 Gallon, Breakfast cereal 36 Ounce",
                     m_Client.ComplianceBuyFoodsToPrint("CB58001", "CB58002"))
    End Sub

    <Fact>
    Public Sub ARedeemedComplianceBuyInstrumentIsOfferedForItsFictionalParticipantAtItsVendorOnly()
        Assert.Equal("Buyer69a|True|0|Buyer69a|True|0|0", m_Client.RedeemedComplianceBuyOffered(6901, "CB69001", "CB69002"))
    End Sub

End Class

''' <summary>The calls of VoidAndComplianceBuyTests, made in the client's domain.</summary>
Public Class VoidAndComplianceBuyClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' A manual instrument generated and confirmed (Pending) and an instrument issued to the family, each voided for the reason
    ''' as the void popup does (ConfirmVoidFI.OnVoid), then read back as FI details read it: "status name, Void offered (not
    ''' one of the voided statuses 4 to 8), void dated today, void's reason" (the void looked up for statuses 4 and 5 only,
    ''' FoodInstrumentHelperVM.FoodInstrumentVoid).
    ''' </summary>
    Public Function VoidManualAndFamilyInstruments(FamilyID As Integer, Reason As String) As String
        Dim manual = FoodInstrumentConsignment.UpdateFoodInstrumentConsignment(1, 1)
        Call New FoodInstrument With {.ctFICreationStatusID = FoodInstrumentCreationStatus.InventoryNotUpdated, .ManualTemplateID = 4101, .ClinicID = 1, .PrintDate = Date.Today}.Save(1, manual)
        FoodIssuance.UpdateFoodInstrumentFICreationStatustoPending(CLng(manual), CLng(manual))
        Dim family = FoodInstrument.IssueFoodInstruments(New List(Of FoodInstrument) From {
            New FoodInstrument With {.FamilyID = FamilyID, .ClinicID = 1, .ctFICreationStatusID = FoodInstrumentCreationStatus.Created, .ExpirationDate = Date.Today.AddDays(20)}}, 0, False).Single()
        Dim voidReason = Lookup.FIVoidReason.GetActiveFIVoidReasons().Single(Function(r) r.Name = Reason)
        Return String.Join("|", {CLng(manual), family.SerialNumber}.Select(Function(serial)
            Dim id = FoodInstrument.GetFoodInstrumentBySerialNumber(serial).ID
            Assert.True(FoodIssuance.VoidSelectedFoodInstruments(1, New List(Of Integer) From {id}, voidReason.ID, Date.Today))
            Dim details = FoodInstrument.GetFoodInstrumentBySerialNumber(serial)
            Dim void = If({4, 5}.Contains(details.ctFICreationStatusID), FoodIssuance.GetFoodInstrumentVoid(details.ID), Nothing)
            Return details.FICreationStatus.Name & " " & (Not {4, 5, 6, 7, 8}.Contains(details.ctFICreationStatusID)) & " " & (void?.VoidDate = Date.Today) & " " & void?.FIVoidReason.Name
        End Function))
    End Function

    ''' <summary>
    ''' Vendor Food Instrument Generation's compliance buy at a clinic without EBT, for each of two fictional participants added
    ''' there: two instruments of the pregnant woman's standard package made as the page makes them (no status), generated,
    ''' then read back as the page reads them to print (Printed, made online): "the participant's name on each found, count".
    ''' </summary>
    Public Function ComplianceBuysToPrint(ParamArray FamilyIdentifiers As String()) As String
        Return String.Join("|", ComplianceBuys(FamilyIdentifiers).Select(Function(found) String.Join(",", found.Select(Function(f) f.PrintName).Distinct()) & " " & found.Count))
    End Function

    ''' <summary>
    ''' The same compliance buys, their instruments read back as the check printing reads them (InstrumentHelper: each line's
    ''' food subcategory, whether it is cash value, its description and unit): "last name: description quantity unit of each
    ''' line" for each participant's instruments.
    ''' </summary>
    Public Function ComplianceBuyFoodsToPrint(ParamArray FamilyIdentifiers As String()) As String
        Return String.Join("|", ComplianceBuys(FamilyIdentifiers).Select(Function(found) String.Join(",", found.Select(Function(f) f.LastName & ": " &
            String.Join(", ", f.FoodInstrumentDetails.Where(Function(d) Not d.FoodSubcategory.IsFruitAndVegetablesCashValue).
                Select(Function(d) d.FoodSubcategory.Description & " " & d.Quantity & " " & d.FoodSubcategory.UnitOfMeasure.Name))).Distinct())))
    End Function

    ''' <summary>
    ''' The same compliance buys, the first participant's first instrument then redeemed at the vendor and saved, as Compliance
    ''' Buy takes them (its fictional participant list, then the instruments offered for the one picked): "last names of the
    ''' participants listed at the vendor|the first's offered instruments are just the redeemed one|count offered for the second";
    ''' then the first's second instrument, first used ten days ago, redeemed three days ago in the afternoon, taken with a window
    ''' from four to three days ago: "|last names listed|offered are just that one|" and, with a window around its first use only,
    ''' "count listed|count offered".
    ''' </summary>
    Public Function RedeemedComplianceBuyOffered(VendorID As Integer, ParamArray FamilyIdentifiers As String()) As String
        Dim buys = ComplianceBuys(FamilyIdentifiers)
        Dim redeemed = buys(0)(0)
        redeemed.VendorID = VendorID
        redeemed.PaidAmount = 12.5D
        redeemed.PaidDate = Date.Today
        FoodIssuance.SaveOrUpdateFoodInstrumentsList(New List(Of FoodInstrument) From {redeemed})
        Dim listed = ComplianceBuy.GetAvailableMockParticipants(VendorID, True, False, Nothing, Nothing)
        Dim offered = ComplianceBuy.GetAvailableFoodInstruments(VendorID, redeemed.MockParticipantID, Nothing, Nothing)
        Return String.Join(",", listed.Select(Function(m) m.LastName)) & "|" & offered.Select(Function(d) d.FoodInstrumentID).SequenceEqual({redeemed.ID}) & "|" &
            ComplianceBuy.GetAvailableFoodInstruments(VendorID, buys(1)(0).MockParticipantID, Nothing, Nothing).Count & "|" & RedeemedLaterOffered(VendorID, buys(0)(1))
    End Function

    Private Function RedeemedLaterOffered(VendorID As Integer, Later As FoodInstrument) As String
        Later.VendorID = VendorID
        Later.PaidAmount = 12.5D
        Later.FirstUseDate = Date.Today.AddDays(-10)
        Later.PaidDate = Date.Today.AddDays(-3).AddHours(15)
        FoodIssuance.SaveOrUpdateFoodInstrumentsList(New List(Of FoodInstrument) From {Later})
        Dim listed = ComplianceBuy.GetAvailableMockParticipants(VendorID, True, False, Date.Today.AddDays(-4), Date.Today.AddDays(-3))
        Dim offered = ComplianceBuy.GetAvailableFoodInstruments(VendorID, Later.MockParticipantID, Date.Today.AddDays(-4), Date.Today.AddDays(-3))
        Return String.Join(",", listed.Select(Function(m) m.LastName)) & "|" & offered.Select(Function(d) d.FoodInstrumentID).SequenceEqual({Later.ID}) & "|" &
            ComplianceBuy.GetAvailableMockParticipants(VendorID, True, False, Date.Today.AddDays(-11), Date.Today.AddDays(-9)).Count & "|" &
            ComplianceBuy.GetAvailableFoodInstruments(VendorID, Later.MockParticipantID, Date.Today.AddDays(-11), Date.Today.AddDays(-9)).Count
    End Function

    ''' <summary>The compliance buys generated for the participants at a new clinic, each as its instruments read back to print.</summary>
    Private Function ComplianceBuys(FamilyIdentifiers As String()) As List(Of List(Of FoodInstrument))
        Dim clinic As New Clinic With {.ClinicName = "Compliance Buy Clinic " & FamilyIdentifiers(0), .DisplayName = "Compliance Buy Clinic " & FamilyIdentifiers(0), .LocalAgencyID = 1, .IsEBTEnabled = False}
        clinic.Save()
        Dim template = FoodIssuance.GetStandardPackageTypes().Single(Function(t) t.ID = 4101)
        Return FamilyIdentifiers.Select(Function(identifier, n)
            Call New MockParticipant With {.FirstName = "Compliance", .LastName = "Buyer" & identifier.Substring(2, 2) & ChrW(AscW("a"c) + n), .FamilyIdentifier = identifier, .ClinicID = clinic.ID}.Save()
            Dim picked = MockParticipant.GetComplianceBuyParticipants().Single(Function(m) m.FamilyIdentifier = identifier)
            Dim instruments = Enumerable.Range(0, 2).Select(Function(i) New FoodInstrument With {.ManualTemplateID = template.ID, .ClinicID = picked.ClinicID, .MockParticipantID = picked.ID,
                .PrintDate = Date.Today, .PrintName = picked.FullNameToPrintOnCheck, .FirstName = picked.FirstNameMiddleInitial, .LastName = picked.LastName, .IssuedDate = Date.Now,
                .FirstUseDate = Date.Today, .LastUseDate = Date.Today.AddDays(30), .FoodInstrumentDetails = Food.GetDefaultFoodPrescription(template.FoodClassificationID.Value).
                    Select(Function(f) New FoodInstrumentDetail With {.FoodSubcategoryID = f.FoodSubcategoryID, .Quantity = f.InitialQuantity}).ToList()}).ToList()
            Dim range = ComplianceBuy.GenerateFoodInstrumentForComplianceBuy(instruments, Clinic.GetClinicByID(picked.ClinicID).IsEBTEnabled.GetValueOrDefault()).Split("-"c)
            Return FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(Long.Parse(range.First), Long.Parse(range.Last), FoodInstrumentCreationStatus.Printed, True)
        End Function).ToList()
    End Function

End Class
