''' <summary>
''' The loads of the pages opened from the menu or their page, through the model calls each page makes.
''' </summary>
<Collection("DataServices")>
Public Class OpenedPagesTests

    Private ReadOnly m_Client As OpenedPagesClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of OpenedPagesClient)()
    End Sub

    <Fact>
    Public Sub ClinicLookupFindsTheAgencysClinicAndItsDetails()
        Assert.Equal("2001 Denver East Clinic|Denver East Clinic 1", m_Client.ClinicLookup("east"))
    End Sub

    <Fact>
    Public Sub RedemptionDiscrepanciesListUntilDismissed()
        Assert.Equal({"1 401 401 June 2026", "0"}, m_Client.RedemptionDiscrepancies())
    End Sub

    <Fact>
    Public Sub EncumbrancesOfTheLocalAgencyInTheFiscalYear()
        Assert.Equal({"Clinic lease"}, m_Client.Encumbrances())
    End Sub

    <Fact>
    Public Sub FamilyWorkflowAveragesByAgencyClinicAndAppointmentType()
        Assert.Equal({"Denver Local Agency 30 600 1200", "Denver Central Clinic 30", "1"}, m_Client.FamilyWorkflow(#2026-06-10#))
    End Sub

    <Fact>
    Public Sub AppointmentStatisticsNameTheSeededVisitsType()
        Assert.Contains("401 Certification", m_Client.AppointmentStatistics(#2026-06-10#, ClinicID:=1))
    End Sub

    <Fact>
    Public Sub StateAgencyInvoicesShowTheirAmountLessAdjustments()
        Assert.Equal("425.00 True", m_Client.StateAgencyInvoice(500D, 75D))
    End Sub

    <Fact>
    Public Sub AppointmentTypePagesAreTheOnesSaved()
        Assert.Equal({401, 402}, m_Client.AppointmentTypePages(9406, {401, 402}))
    End Sub

    <Fact>
    Public Sub ClinicRoomPagesAreTheOnesSaved()
        Assert.Equal({407}, m_Client.ClinicRoomPages(9407, {407}))
    End Sub

    <Fact>
    Public Sub RegionalAreaOfTheClinicListsItsClinics()
        Assert.Equal("Front Range Region Denver Central Clinic", m_Client.RegionalAreaOfClinic(1))
    End Sub

    <Fact>
    Public Sub UpcCriteriaSubcategoriesCarryTheirCategory()
        Assert.Equal("Milk Whole milk Milk", m_Client.UpcCriteria())
    End Sub

    <Fact>
    Public Sub ParentHeightAndWeightAreCheckedAgainstTheirRanges()
        Assert.Equal({"IllegalAboveRange 84 in", "OK", "BelowRange 41 kg"}, m_Client.ParentalChecks())
    End Sub

    <Fact>
    Public Sub TodaysWomanMeasurementIsTheApplicationsContact()
        Assert.Equal("True 61.5", m_Client.TodaysWomanMeasurement())
    End Sub

    <Fact>
    Public Sub TodaysRefusalsOfTheFamilyNameTheirMember()
        Assert.Equal({"Rosa Quintana"}, m_Client.TodaysRefusals())
    End Sub

End Class

''' <summary>The model calls of the opened pages, made in the client's domain.</summary>
Public Class OpenedPagesClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' ClinicLookup: the state's agencies, the clinics whose name has the text in the first agency, and the chosen
    ''' one's details (what CreateAndMaintainClinic and ClinicStatistics take): "ID name|display name local agency".
    ''' </summary>
    Public Function ClinicLookup(NamePart As String) As String
        Dim agency = Clinic.GetAgenciesForState(1).First()
        Dim found = Clinic.GetClinicBasicInfoByCriteria(NamePart, Nothing, Nothing, agency.ID, 0).Single()
        Dim details = Clinic.GetClinicDetailsByID(found.ID)
        Return found.ID & " " & found.ClinicName & "|" & details.DisplayName & " " & details.LocalAgencyID
    End Function

    ''' <summary>
    ''' EBTRedemptionDiscrepancies: the first page (count, family WIC ID, unique number, month), then the count after
    ''' its rows are dismissed.
    ''' </summary>
    Public Function RedemptionDiscrepancies() As String()
        Dim filter As New EBTRedemptionDiscrepancySearchObject()
        Dim page = RedemptionDiscrepancy.GetEBTRedemptionDiscrepancies(False, 50, 0, New List(Of SortDescription), filter)
        Dim first = page.Single()
        Dim listed = RedemptionDiscrepancy.GetEBTRedemptionDiscrepancyCount(False, filter) & " " & first.FamilyWicID & " " &
            first.RedemptionTransaction.EBTUniqueTransactionID & " " & ParticipationMonth.GetParticipationMonth(first.RedemptionTransaction.ParticipationMonthID).Description
        RedemptionDiscrepancy.SaveDismissals(page.Select(Function(d) d.ID).ToList())
        Return {listed, CStr(RedemptionDiscrepancy.GetEBTRedemptionDiscrepancyCount(False, filter))}
    End Function

    ''' <summary>
    ''' EncumbranceorReserveTransactions: the local agency's encumbrances (category 3) of the fiscal year, with its
    ''' expense level headings at hand; a reserve, another agency's and a later encumbrance are left out.
    ''' </summary>
    Public Function Encumbrances() As String()
        Dim headings = LevelDescription.GetFirstLevelDescription(True)
        Assert.Equal("Division", headings.Level1Description)
        For Each t In {New StateAccountingPreTransaction With {.Name = "Clinic lease", .AccountingPreTransactionCategoryID = 3, .LocalAgencyID = 9403, .StartDate = #2030-11-01#, .Amount = -1200D},
                       New StateAccountingPreTransaction With {.Name = "Reserve", .AccountingPreTransactionCategoryID = 2, .LocalAgencyID = 9403, .StartDate = #2030-11-01#},
                       New StateAccountingPreTransaction With {.Name = "Other agency", .AccountingPreTransactionCategoryID = 3, .LocalAgencyID = 9404, .StartDate = #2030-11-01#},
                       New StateAccountingPreTransaction With {.Name = "Next year", .AccountingPreTransactionCategoryID = 3, .LocalAgencyID = 9403, .StartDate = #2031-10-01#}}
            t.Save()
        Next
        Return StateAccountingPreTransaction.GetTransactionsByDate(3, 1, 9403, #2030-10-01#, #2031-09-30#).Select(Function(t) t.Name).ToArray()
    End Function

    ''' <summary>
    ''' FamilyWorkFlowData: the day's averages of the local agency (minutes in clinic, seconds waited, seconds served),
    ''' of its clinic (LocalAgencyStatisticsVM's rows) and the clinic's appointment type rows.
    ''' </summary>
    Public Function FamilyWorkflow(Day As Date) As String()
        Dim agency = WorkflowTiming.GetWorkFlowSummaryByLocalAgency(Day, Nothing, Nothing, New List(Of Integer) From {1}).Single()
        Dim clinicRow = WorkflowTiming.GetWorkFlowSummaryByClinic(Day, Nothing, Nothing, 1, New List(Of Integer) From {1, 2001}).Single()
        Dim types = WorkflowTiming.GetWorkFlowSummaryByAppointmentTypeAndClinic(Day, Nothing, Nothing, clinicRow.ClinicID)
        Return {agency.LocalAgencyName & " " & agency.AverageTotalAppointmentTime & " " & agency.AverageTotalWaitTime & " " & agency.AverageTotalServiceTime,
                clinicRow.ClinicName & " " & clinicRow.AverageTotalAppointmentTime, CStr(types.Count)}
    End Function

    ''' <summary>AppointmentStatisticsVM.Initialize: the clinic's appointments of the day with workflow timings, each with its type's name as the page looks it up.</summary>
    Public Function AppointmentStatistics(Day As Date, ClinicID As Integer) As String()
        Dim types = WorkflowTiming.GetAllAppointmentTypes()
        Return WorkflowTiming.GetAppointmentsByClinicAgencyDate(Day, Nothing, Nothing, Nothing, ClinicID).
            Select(Function(_R) _R.AppointmentID & " " & types.Where(Function(x) x.ID = _R.AppointmentTypeID).FirstOrDefault().Name).ToArray()
    End Function

    ''' <summary>
    ''' ManageEBCI: a saved invoice listed with its transaction's amount less its adjustments, and its format (redeemed up to
    ''' 2019, before StateAgencyInvoiceTests' invoices, so it is never the latest invoice that test reads).
    ''' </summary>
    Public Function StateAgencyInvoice(Amount As Decimal, Adjustment As Decimal) As String
        Dim transaction As New StateAccountingPreTransaction With {.Name = "EBCI invoice", .AccountingPreTransactionCategoryID = 4, .StartDate = #2019-12-01#, .Amount = Amount}
        transaction.Save()
        Dim invoiceID = New Model.StateAgencyInvoice With {.StateAccountingPreTransactionID = transaction.ID, .LastRedemptionDate = #2019-11-30#, .IsEBT = True}.SaveOrUpdateStateAgencyInvoice()
        Call New StateAgencyInvoiceAdjustment With {.StateAgencyInvoiceID = invoiceID, .Amount = Adjustment, .AdjustmentDate = #2019-12-15#}.SaveAdjustment()
        Dim listed = DataServicesFactory.GetFinanceDataService().GetStateAgencyInvoiceTransactions().Single(Function(i) i.ID = invoiceID)
        Dim shown As Decimal = StateAccountingPreTransaction.GetTransactionsByID(listed.StateAccountingPreTransactionID).Amount - StateAgencyInvoiceAdjustment.GetTotalAdjustmentAmount(listed.ID)
        Return shown.ToString("0.00", Globalization.CultureInfo.InvariantCulture) & " " & listed.IsEBT
    End Function

    ''' <summary>NavPageByAppointmentType: the pages ticked and saved for the type are the ones it lists selected.</summary>
    Public Function AppointmentTypePages(AppointmentTypeID As Integer, Ticked As Integer()) As Integer()
        Dim pages = NavPagesByAppointmentType.GetNavPages(AppointmentTypeID)
        NavPagesByAppointmentType.SaveNavPages(AppointmentTypeID, pages.Where(Function(p) Ticked.Contains(p.NavPageID)).Select(Function(p) New NavPagesByAppointmentType With {.NavPageID = p.NavPageID, .Selected = True}).ToList())
        Return NavPagesByAppointmentType.GetNavPages(AppointmentTypeID).Where(Function(p) p.Selected).Select(Function(p) p.NavPageID).ToArray()
    End Function

    ''' <summary>NavPageByClinicRoom: the pages ticked and saved for the room are the ones it lists selected.</summary>
    Public Function ClinicRoomPages(ClinicRoomID As Integer, Ticked As Integer()) As Integer()
        Dim pages = NavPagesByClinicRoom.GetNavPages(ClinicRoomID)
        NavPagesByClinicRoom.SaveNavPages(ClinicRoomID, pages.Where(Function(p) Ticked.Contains(p.NavPageID)).Select(Function(p) New NavPagesByClinicRoom With {.NavPageID = p.NavPageID, .Selected = True}).ToList())
        Return NavPagesByClinicRoom.GetNavPages(ClinicRoomID).Where(Function(p) p.Selected).Select(Function(p) p.NavPageID).ToArray()
    End Function

    ''' <summary>RegionalAreaVM: the area in effect today that holds the clinic, and its clinics' names.</summary>
    Public Function RegionalAreaOfClinic(ClinicID As Integer) As String
        Dim area = RegionalArea.GetRegionalAreaAssociations(1, TormevoDate.Today).Single(Function(a) a.ClinicIDs.Contains(ClinicID))
        Return area.DisplayName & " " & String.Join(",", area.ClinicIDs.Select(Function(id) Clinic.GetClinic(id).ClinicName))
    End Function

    ''' <summary>
    ''' UPCSearchCriteria: the categories, and a seeded subcategory as the full list gives it, with the category the
    ''' category filter reads.
    ''' </summary>
    Public Function UpcCriteria() As String
        Dim milk = FoodCategory.GetAllFoodCategories().Single(Function(c) c.ID = 401)
        Dim listed = FoodSubcategory.GetFoodSubcategories(0).Single(Function(s) s.Description = "Whole milk")
        Return milk.Description & " " & listed.Description & " " & listed.FoodCategory.Description
    End Function

    ''' <summary>
    ''' ParentalBMIControl: a parent 100 in tall (possible only up to 96 in), 170 cm tall, weighing 30 kg (plausible from
    ''' 41 kg) checked as the page does (result and the limit the message shows).
    ''' </summary>
    Public Function ParentalChecks() As String()
        Dim tall = New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1HEIGHT, 100D))
        Dim metric = New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1HEIGHTCM, 170D))
        Dim light = New WICElementValidationResultWeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1WEIGHTKG, 30D))
        Return {tall.Result.ToString() & " " & tall.StandardMaxValue.DisplayString(True), metric.Result.ToString(),
                light.Result.ToString() & " " & light.MetricMinValue.DisplayString(False)}
    End Function

    ''' <summary>
    ''' WomanAnthropometricContactVM: today's contact saved with the woman's application is the one the page reads back
    ''' (Cache.Retrieve of her application): a woman's contact, and its weight (kg).
    ''' </summary>
    Public Function TodaysWomanMeasurement() As String
        Dim woman As New Woman With {.ID = 9410}
        Call New Application With {.IndividualID = woman.ID}.AddOrUpdateAnthropometricContact(
            New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = TormevoDate.Today, .ContactDate = TormevoDate.Today, .Weight = New Weight(MeasurementType.Metric, 61D, 500D)})
        Dim contact = Cache.Retrieve(Of Application)(woman.ID).AnthropometricContact
        Return (TypeOf contact Is WomanAnthropometricContact) & " " & contact.Weight.TotalWeightInKiloGrams.ToString("0.0", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' NutritionEducationContactRefusalVM: a family member's refusal recorded today, and another day's; today's refusals of
    ''' the family's members, by the member's name (the page's "already refused today" list).
    ''' </summary>
    Public Function TodaysRefusals() As String()
        Dim rosa As New Woman With {.ID = 9411, .FirstName = "Rosa", .LastName = "Quintana"}
        Dim contacts As New List(Of NutritionEducationContact)
        For Each contactDay As Date In {TormevoDate.Today, TormevoDate.Today.AddDays(-1)}
            Dim contact As New NutritionEducationContact With {.IndividualID = rosa.ID, .Individual = rosa, .ContactDate = contactDay, .WasNutritionEducationOffered = True}
            contact.NutritionEducationContactRefusals.Add(New NutritionEducationContactRefusal With {.RefusedDate = contactDay})
            contacts.Add(contact)
        Next
        Call New NutritionEducationContact().SaveNutrionEducationContact(contacts)
        Return NutritionEducationContact.GetNutritionEducationContactByIndividualAndDate(New List(Of Integer) From {rosa.ID, 9412}, TormevoDate.Today, "R").
            Select(Function(c) c.Individual.FullName).ToArray()
    End Function

End Class
