''' <summary>
''' Checks that the model calls behind the vendor-area screens store what those screens save and
''' read it back, from clinic monitoring and owner duplicates to rebates, vendor search and
''' disqualification. Tests share one DataServicesFixture through the xUnit "DataServices"
''' collection and call VendorsAreaClient through m_Client. The client inherits MarshalByRefObject,
''' so each call crosses domains by proxy and returns only numbers, strings, dates, arrays or
''' tuples. Most tests save with one client method and read back with another, so the save must run
''' first.
''' </summary>
<Collection("DataServices")>
Public Class VendorsAreaTests

    Private ReadOnly m_Client As VendorsAreaClient

    ''' <summary>
    ''' xUnit hands the collection's shared fixture to each new instance of the class, and the
    ''' fixture builds the client that every test below calls.
    ''' </summary>
    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorsAreaClient)()
    End Sub

    <Fact>
    Public Sub LocalAgencyMonitoringSaveKeepsTheRescheduledClinicMonitoring()
        Dim id = m_Client.ScheduleClinicMonitoring(7701, 7702, #2026-11-02#, #2026-11-04#)
        Assert.NotEqual(0, id)
        ' Resaving with the ID the first call returned must return that same ID. The agency must
        ' then list only the new start, 2026-11-09, so the update replaced the dates rather than
        ' adding a second monitoring.
        Assert.Equal(id, m_Client.ScheduleClinicMonitoring(7701, 7702, #2026-11-09#, #2026-11-10#, id))
        Assert.Equal({"2026-11-09"}, m_Client.ScheduledStarts(7701))
    End Sub

    <Fact>
    Public Sub VendorOwnerFindDuplicatesNamesTheVendorOfTheSameNamedOwner()
        ' The vendor name has no unique suffix, and the duplicate lookups use Single. The data
        ' must therefore hold exactly one owner named Ada Ownerby, or the lookups throw.
        m_Client.SaveVendorWithOwner("Duplicate Grocer", "Ada", "Ownerby")
        ' The lookup is given "ada" and "OWNERBY", so the expected match requires owner names to
        ' compare without regard to case.
        Assert.Equal("Duplicate Grocer", m_Client.DuplicateVendorName("ada", "OWNERBY"))
        Assert.Equal("Ada", m_Client.OwnerFirstName(m_Client.DuplicateOwnerID("Ada", "Ownerby")))
    End Sub

    <Fact>
    Public Sub VendorCheckItemFinishStoresTheFinishedStepInItsAuthorization()
        ' Authorization 8820 is stored with one step whose VendorAuthorizationStepID is 8821.
        ' FinishStep fetches that step by 8821, and the check reads the authorization's steps,
        ' keeping only finished ones with that step ID.
        m_Client.SaveAuthorizationWithStep(8820, 8821)
        m_Client.FinishStep(8821, "signed")
        Assert.Equal("signed", m_Client.FinishedStepComment(8820, 8821))
    End Sub

    <Fact>
    Public Sub UpcAddEditFindsTheUpcInAMinimumInventoryDefinition()
        ' The result must be False before the listing and True after it. The only change in
        ' between is peer group 8831's inventory gaining one detail that carries UPC 8830.
        Assert.False(m_Client.UpcInMinimumInventory(8830))
        m_Client.SaveMinimumInventoryListing(8831, 8830)
        Assert.True(m_Client.UpcInMinimumInventory(8830))
    End Sub

    <Fact>
    Public Sub VendorRepresentativeSaveKeepsTheRepresentative()
        Dim id = m_Client.SaveRepresentative("Rita", "Repp")
        Assert.NotEqual(0, id)
        ' Contains rather than Equal, because the list holds every stored representative, not just
        ' this one.
        Assert.Contains("Rita Repp", m_Client.RepresentativeNames())
    End Sub

    <Fact>
    Public Sub VendorCommunicationStatusUpdateKeepsTheStatusAndTheArchive()
        Dim id = m_Client.SaveEmailedCommunication(8840, "Dear Corner Grocer")
        ' The communication is stored with status "None". After the update, both the new status
        ' and the archived text must read back, so the status update must leave the archive as it
        ' was.
        m_Client.UpdateCommunicationStatus(id, "Delivered")
        Assert.Equal(Tuple.Create("Delivered", "Dear Corner Grocer"), m_Client.CommunicationStatusAndText(id))
    End Sub

    <Fact>
    Public Sub VendorBeginReauthorizationGivesTheVendorAnAuthorizationInApproval()
        ' A vendor saved with local agency 0 goes through BeginReauthorization. The reread vendor
        ' must report IsReAuthorizing, and its reauthorization authorization must have status ID
        ' 3.
        Dim id = m_Client.SaveVendor("Reauthorizing Grocer", 0)
        m_Client.BeginReauthorization(id)
        Assert.Equal(Tuple.Create(True, 3), m_Client.Reauthorization(id))
    End Sub

    <Fact>
    Public Sub VendorIsCompletelyAppealedOnceEveryHearingHasAnOutcome()
        Dim id = m_Client.SaveVendor("Appealing Grocer", 0)
        ' The same hearing is saved twice, first without an outcome and then under its returned ID
        ' with outcome "Upheld". IsCompletelyAppealed must go from False to True once this only
        ' hearing has an outcome.
        Dim hearingID = m_Client.SaveAppealHearing(id, False)
        Assert.False(m_Client.IsCompletelyAppealed(id))
        m_Client.SaveAppealHearing(id, True, hearingID)
        Assert.True(m_Client.IsCompletelyAppealed(id))
    End Sub

    <Fact>
    Public Sub VendorMassPeerGroupUpdateMovesTheVendorToTheChosenPeerGroup()
        Dim id = m_Client.SaveVendor("Peer Grocer", 0)
        ' Worked: choosing the suggested group gives (8851, 1, 0), and choosing the next best then
        ' gives (8852, 0, 1). The second update must move the vendor and leave 8851 empty, rather
        ' than add a second assignment. The counts assume no other vendor is in either group.
        m_Client.MassPeerGroupUpdate(id, 8851, 8852, True)
        Assert.Equal(Tuple.Create(8851, 1, 0), m_Client.PeerGroupAssignment(id, 8851, 8852))
        m_Client.MassPeerGroupUpdate(id, 8851, 8852, False)
        Assert.Equal(Tuple.Create(8852, 0, 1), m_Client.PeerGroupAssignment(id, 8851, 8852))
    End Sub

    <Fact>
    Public Sub PriceSurveySearchFindsTheVendorsActiveAndPendingSurveys()
        Dim id = m_Client.SaveVendor("Surveyed Grocer", 0)
        ' Surveys effective ten days ago and twenty days ahead must show as Active and Pending.
        ' The Active filter keeps only the first, while All keeps both, ordered by effective date.
        m_Client.SavePriceSurvey(id, Date.Today.AddDays(-10))
        m_Client.SavePriceSurvey(id, Date.Today.AddDays(20))
        Assert.Equal({"Active"}, m_Client.SearchPriceSurveys(id, PriceSurvey.PriceSurveyStatusesDisplay.Active))
        Assert.Equal({"Active", "Pending"}, m_Client.SearchPriceSurveys(id, PriceSurvey.PriceSurveyStatusesDisplay.All))
    End Sub

    <Fact>
    Public Sub VendorRiskAnalysisInvestigationsPutTheSavedRowsUnderInvestigation()
        Dim id = m_Client.SaveVendor("Risky Grocer", 0)
        ' The returned analysis ID and the vendor ID locate the analysis row that
        ' CreateInvestigations must have marked UnderInvestigation.
        Dim analysisID = m_Client.SaveRiskAnalysisAndInvestigate(id)
        Assert.True(m_Client.IsRowUnderInvestigation(analysisID, id))
    End Sub

    <Fact>
    Public Sub VendorRiskAnalysisFISettingSaveIsTheCurrentSetting()
        ' The newest FI setting must become the current one and keep its types in the order added,
        ' because Equal on arrays also compares order.
        m_Client.SaveFISetting({8861, 8862})
        Assert.Equal({8861, 8862}, m_Client.CurrentFITypeIDs())
    End Sub

    <Fact>
    Public Sub RebateContractSubcatDataFindsTheContractsOfTheSubcategory()
        m_Client.SaveRebateContract("RC-8870", 8870)
        ' The contract must be found by its subcategory alone, through RebateContractSubcatData's
        ' search.
        Assert.Equal({"RC-8870"}, m_Client.ContractsForSubcategory(8870))
    End Sub

    <Fact>
    Public Sub RebateInvoiceDetailsReadAPaid364FluidOunceFormulaLineAs3Point5Cans()
        ' Worked: 364 fl oz spread over subcategory 4105's 104 fl oz cans is 3.5 cans. At 2.00 a
        ' can the rebate is 3.5 × 2.00 = 7.00, giving "3.5|2.00|7.00".
        Assert.Equal("3.5|2.00|7.00", m_Client.PaidFormulaRebateLine(8890, "RC-8890", #2031-07-14#, 364))
    End Sub

    <Fact>
    Public Sub RebateInvoiceNumbersFollowTheInvoicesOfTheMonth()
        ' Both redemption dates fall in March 2026, so the numbers run 202603-01 then 202603-02,
        ' which means the second call must see the first saved invoice. "-01" holds only if no
        ' March 2026 invoice existed before this test.
        Dim first = m_Client.SaveRebateInvoice(#2026-03-15#)
        Assert.Equal("202603-01", first)
        Assert.Equal("202603-02", m_Client.SaveRebateInvoice(#2026-03-31#))
    End Sub

    <Fact>
    Public Sub RebateInvoiceAdjustmentSaveIsTheInvoicesAdjustment()
        m_Client.SaveRebateInvoiceAdjustment(8880, 12.5D)
        ' The adjustment is looked up by its invoice ID alone, so exactly the amount saved for
        ' invoice 8880 must come back.
        Assert.Equal(12.5D, m_Client.RebateInvoiceAdjustmentAmount(8880))
    End Sub


    ''' <summary>Vendor search: status, owner's last name, phone, address and application ID each narrow the search; a high-risk record makes the vendor high risk.</summary>
    <Fact>
    Public Sub VendorSearchAppliesEachFilterAndFindsHighRiskVendors()
        ' Both vendors match the name "Filtered Foods 3201", since the second only adds " Too".
        ' Each filter below must therefore be what narrows the result to the first vendor: status
        ' 8 against 1, owner last name, phone and street.
        Dim id = m_Client.SaveSearchableVendor("Filtered Foods 3201", "Quill3201", "(303) 555-3201", "3201 Elm St", Disqualified:=True)
        m_Client.SaveSearchableVendor("Filtered Foods 3201 Too", "Other3201", "(303) 555-9999", "1 Oak St", Disqualified:=False)
        Assert.Equal({id}, m_Client.FindVendors("Filtered Foods 3201", Status:=8))
        ' The lowercase "quill3201" against the stored "Quill3201", the phone fragment "555-3201"
        ' and the word "Elm" require matching that ignores case and accepts part of a value.
        Assert.Equal({id}, m_Client.FindVendors("Filtered Foods 3201", OwnerLastName:="quill3201"))
        Assert.Equal({id}, m_Client.FindVendors("Filtered Foods 3201", Phone:="555-3201"))
        Assert.Equal({id}, m_Client.FindVendors("Filtered Foods 3201", Address:="Elm"))
        Assert.Equal("Disqualified", m_Client.StatusShown(id))
        ' Before MarkHighRisk the high-risk filter must find neither vendor of that name; after
        ' it, it must find only the first.
        Assert.Empty(m_Client.FindVendors("Filtered Foods 3201", HighRisk:=True))
        m_Client.MarkHighRisk(id)
        Assert.Equal({id}, m_Client.FindVendors("Filtered Foods 3201", HighRisk:=True))
    End Sub

    ''' <summary>Vendor risk analysis: an indicator beyond sanctions and investigations (participant complaints) scores from the stored complaints.</summary>
    <Fact>
    Public Sub RiskAnalysisScoresParticipantComplaints()
        ' Worked: two complaints meet the threshold of 2 and score the weight 4. A total of 4
        ' reaches the total threshold of 3, so the row is flagged: "4 True".
        Assert.Equal("4 True", m_Client.ComplaintRiskScore("Complained About 3202"))
    End Sub

    <Fact>
    Public Sub DefinePeerGroupAndPeerGroupAssignmentPutTheVendorInTheNewGroup()
        Dim groupID = m_Client.DefinePeerGroup("Corner Stores 4001", 3D)
        ' The new group must read back with its name and its minimum of 3 registers. Then it must
        ' hold exactly one vendor, the one just assigned, as its current group.
        Assert.Equal(Tuple.Create("Corner Stores 4001", 3D), m_Client.PeerGroupWithRegisters(groupID))
        Dim id = m_Client.SaveVendor("Assigned Grocer", 0)
        m_Client.AssignPeerGroup(id, groupID)
        Assert.Equal(Tuple.Create(groupID, 1), m_Client.CurrentPeerGroupAndCount(id, groupID))
    End Sub

    <Fact>
    Public Sub VendorAppealSavesTheNewHearingOfTheVendor()
        Dim id = m_Client.SaveVendor("Appealed Grocer", 0)
        Dim hearingID = m_Client.SaveAppealHearing(id, "Hale", "Courthouse 4")
        ' The vendor must have exactly this one hearing, read back with the ID, officer last name
        ' and location it was saved with.
        Assert.Equal({Tuple.Create(hearingID, "Hale", "Courthouse 4")}, m_Client.AppealHearings(id))
    End Sub

    <Fact>
    Public Sub VendorMonitoringVisitSavesTheAuthorizationsVisitAndItsClosing()
        Dim id = m_Client.SaveVendor("Visited Grocer", 0)
        Dim visitID = m_Client.SaveMonitoringVisit(id)
        ' Saving the visit also records it on the current authorization. Closing it must end the
        ' open visit, while the authorization keeps the same visit ID.
        Assert.Equal(Tuple.Create(True, visitID), m_Client.OpenVisitAndAuthorizationVisit(id))
        m_Client.CloseMonitoringVisit(visitID)
        Assert.Equal(Tuple.Create(False, visitID), m_Client.OpenVisitAndAuthorizationVisit(id))
    End Sub

    <Fact>
    Public Sub ComplianceBuySavedInTheOpenInvestigationStaysOpenUntilCompleted()
        Dim id = m_Client.SaveVendor("Bought Grocer", 0)
        Dim buyID = m_Client.SaveComplianceBuy(id, 12.5D)
        ' The buy is saved in an investigation that SaveComplianceBuy opens first, and it must
        ' stay open until CompleteComplianceBuy sets its completion. Its receipt total is 12.5
        ' either way.
        Assert.Equal(Tuple.Create(True, 12.5D), m_Client.OpenBuyAndReceiptTotal(id, buyID))
        m_Client.CompleteComplianceBuy(buyID)
        Assert.Equal(Tuple.Create(False, 12.5D), m_Client.OpenBuyAndReceiptTotal(id, buyID))
    End Sub

    <Fact>
    Public Sub VendorDisqualificationDisqualifiesTheVendorsAuthorizationUntilItsEnd()
        Dim id = m_Client.SaveVendor("Disqualified Grocer", 0)
        m_Client.Disqualify(id, 6)
        ' Worked: a six-month disqualification from today must leave the current authorization at
        ' status 8, the value SaveSearchableVendor uses for disqualified. The authorization must
        ' expire at today plus six months, with one disqualification on record.
        Assert.Equal(Tuple.Create(8, Date.Today.AddMonths(6), 1), m_Client.AuthorizationStatusEndAndDisqualifications(id))
    End Sub

    <Fact>
    Public Sub VendorAuthorizationChecklistOfTheReauthorizationCompletesItsStep()
        Dim id = m_Client.SaveVendor("Checklisted Grocer", 0)
        m_Client.BeginReauthorization(id)
        ' The reauthorization's Banking step starts unfinished with no comment, and completing it
        ' must report True and then read back finished with that comment. The expected 2 is the
        ' step's SystemDefinedVendorAuthorizationStepID, which the filter keeps only when it
        ' equals Banking.
        Assert.Equal({Tuple.Create(2, False, CType(Nothing, String))}, m_Client.ReauthorizationChecklist(id))
        Assert.True(m_Client.CompleteReauthorizationBankingStep(id, "bank verified"))
        Assert.Equal({Tuple.Create(2, True, "bank verified")}, m_Client.ReauthorizationChecklist(id))
    End Sub

End Class

''' <summary>The vendor-area calls of the tests, made in the client's domain.</summary>
Public Class VendorsAreaClient
    Inherits MarshalByRefObject

    ''' <summary>Schedules an on-site monitoring of the clinic as LocalAgencyMonitoring's Save stores it; returns its ID.</summary>
    Public Function ScheduleClinicMonitoring(LocalAgencyID As Integer, ClinicID As Integer, StartDate As Date, EndDate As Date, Optional ID As Integer = 0) As Integer
        ' ID 0, the default, asks for a new monitoring, while an earlier ID resaves that one. The
        ' value AddOrUpdateClinicMonitoring returns is what the test treats as the monitoring's
        ' ID.
        Return LocalAgencyMonitoring.AddOrUpdateClinicMonitoring(New ClinicMonitoring With {.ID = ID, .LocalAgencyID = LocalAgencyID, .ClinicID = ClinicID,
                                                                                            .ScheduledStartDate = StartDate, .ScheduledEndDate = EndDate,
                                                                                            .IsOnSiteMonitoring = True, .IsSchedule = True})
    End Function

    Public Function ScheduledStarts(LocalAgencyID As Integer) As String()
        ' ScheduledStartDate is nullable and read with .Value, so any monitoring of the agency
        ' without a start date throws InvalidOperationException here.
        Return LocalAgencyMonitoring.GetClinicMonitoringByLocalAgencyID(LocalAgencyID).Select(Function(m) m.ScheduledStartDate.Value.ToString("yyyy-MM-dd")).ToArray()
    End Function

    ''' <summary>Saves a new vendor listing one owner, as the vendor screen saves it.</summary>
    Public Sub SaveVendorWithOwner(VendorName As String, FirstName As String, LastName As String)
        Dim v As New Vendor With {.Name = VendorName}
        ' Status argument 1 and a fixed address are used. The owner links, states and answers are
        ' passed as Nothing, where VendorSaveClient passes empty lists.
        v.Save(1, New Address With {.StreetAddress1 = "1 Main St", .ZipCode = "00001"}, New VendorOperation(), New List(Of HoursOfOperation),
               New List(Of VendorOwner) From {New VendorOwner With {.Person = New Person With {.FirstName = FirstName, .LastName = LastName}}},
               Nothing, Nothing, False, False, Nothing)
    End Sub

    Public Function DuplicateVendorName(FirstName As String, LastName As String) As String
        ' Single throws unless exactly one duplicate matches, so the name returned belongs to the
        ' only vendor whose owner has these names.
        Return VendorOwner.FindDuplicates(FirstName, LastName).Single().VendorName
    End Function

    Public Function DuplicateOwnerID(FirstName As String, LastName As String) As Integer
        Return VendorOwner.FindDuplicates(FirstName, LastName).Single().ID
    End Function

    Public Function OwnerFirstName(ID As Integer) As String
        Return VendorOwner.GetOwner(ID).Person.FirstName
    End Function

    Public Sub SaveAuthorizationWithStep(AuthorizationID As Integer, StepID As Integer)
        ' A bare VendorAuthorization carrying only its ID and one step goes to the update. The
        ' step holds the same authorization ID so FinishedStepComment can find it through the
        ' authorization.
        VendorAuthorization.UpdateVendorAuthorization(New VendorAuthorization With {.ID = AuthorizationID,
            .VendorAuthorizationSteps = New List(Of VendorAuthorizationStep) From {New VendorAuthorizationStep With {.VendorAuthorizationID = AuthorizationID, .VendorAuthorizationStepID = StepID}}})
    End Sub

    ''' <summary>Finishes the step with a comment, as VendorCheckItemFinishPopup does.</summary>
    Public Sub FinishStep(StepID As Integer, Comment As String)
        ' The step is read, marked finished with the comment, then stored through
        ' VendorAuthorizationStep's own update, not the authorization's.
        Dim [step] = VendorAuthorization.GetVendorAuthorizationStep(StepID)
        [step].Comment = Comment
        [step].IsFinished = True
        VendorAuthorizationStep.UpdateVendorAuthorizationStep([step])
    End Sub

    Public Function FinishedStepComment(AuthorizationID As Integer, StepID As Integer) As String
        ' With IsFinished in the filter, Single throws if the step is unfinished or listed twice,
        ' so the check fails instead of returning a comment.
        Return VendorAuthorization.GetVendorAuthorizationSteps(AuthorizationID).Single(Function(s) s.VendorAuthorizationStepID = StepID AndAlso s.IsFinished).Comment
    End Function

    Public Function UpcInMinimumInventory(UPCID As Integer) As Boolean
        Return UPC.UPCExistsInMinimumInventoryDefinition(UPCID)
    End Function

    Public Sub SaveMinimumInventoryListing(PeerGroupID As Integer, UPCID As Integer)
        ' The detail carries a UPC instead of the FoodSubCategoryID that
        ' VendorMinimumInventoryClient sets. With no ID given, it is saved the way that client
        ' saves new inventories.
        Dim inventory As New VendorMinimumInventory With {.PeerGroupID = PeerGroupID,
            .VendorMinimumInventoryDetails = New List(Of VendorMinimumInventoryDetail) From {New VendorMinimumInventoryDetail With {.UPCID = UPCID, .Quantity = 1}}}
        inventory.Save()
    End Sub

    Public Function SaveRepresentative(FirstName As String, LastName As String) As Integer
        Return VendorRepresentative.Save(New VendorRepresentative With {.FirstName = FirstName, .LastName = LastName})
    End Function

    ''' <summary>The representatives as VendorRepresentative's screen lists them.</summary>
    Public Function RepresentativeNames() As String()
        ' The names are read through the vendor data service directly, joined as first and last
        ' name with one space.
        Return DataServicesFactory.GetVendorDataservice().GetAllRepresentatives().Select(Function(r) r.FirstName & " " & r.LastName).ToArray()
    End Function

    ''' <summary>Stores a vendor communication e-mailed with that text (as EmailVendorCommunication archives it); returns its ID.</summary>
    Public Function SaveEmailedCommunication(VendorID As Integer, Text As String) As Integer
        ' Delivery is e-mail, the status starts as "None" and SentDate is now. The service's
        ' return value is passed on as the communication's ID.
        Return DataServicesFactory.GetVendorDataservice().SaveVendorCommunication(New VendorCommunication With {.VendorID = VendorID, .DeliveryTypeID = VendorCommunication.EmailDeliveryTypeID,
                                                                                                           .ArchiveText = Text, .Status = "None", .SentDate = Date.Now})
    End Function

    ''' <summary>Sets the communication's status as VendorCommunicationStatusUpdate does.</summary>
    Public Sub UpdateCommunicationStatus(ID As Integer, Status As String)
        ' The communication is reread by ID and changed only in Status before UpdateStatus stores
        ' it.
        Dim communication = VendorCommunication.GetVendorCommunication(ID)
        communication.Status = Status
        communication.UpdateStatus()
    End Sub

    Public Function CommunicationStatusAndText(ID As Integer) As Tuple(Of String, String)
        ' The status comes from the communication record and the text from its archive, read in
        ' two separate calls.
        Return Tuple.Create(VendorCommunication.GetVendorCommunication(ID).Status, VendorCommunication.GetArchiveTextFile(ID))
    End Function

    Public Function SaveVendor(Name As String, LocalAgencyID As Integer) As Integer
        Dim v As New Vendor With {.Name = Name, .LocalAgencyID = LocalAgencyID}
        ' The name is not made unique, and the ID is read from v afterwards, so callers rely on
        ' Save filling in v.ID.
        v.Save(1, New Address With {.StreetAddress1 = "2 Main St", .ZipCode = "00002"}, New VendorOperation(), New List(Of HoursOfOperation),
               New List(Of VendorOwner), Nothing, Nothing, False, False, Nothing)
        Return v.ID
    End Function

    Public Sub BeginReauthorization(VendorID As Integer)
        Vendor.GetVendor(VendorID).BeginReauthorization()
    End Sub

    Public Function Reauthorization(VendorID As Integer) As Tuple(Of Boolean, Integer)
        ' The vendor is reread by ID so that both values reflect what BeginReauthorization stored.
        Dim v = Vendor.GetVendor(VendorID)
        Return Tuple.Create(v.IsReAuthorizing, v.ReauthorizationVendorAuthorization.VendorAuthorizationStatusID)
    End Function

    Public Function SaveAppealHearing(VendorID As Integer, Decided As Boolean, Optional ID As Integer = 0) As Integer
        ' When Decided is true the hearing gets outcome 1, "Upheld"; otherwise it gets none. ID 0
        ' stores a new hearing and an earlier ID resaves it, which lets the test add an outcome to
        ' the same hearing.
        Return VendorAppealHearing.Save(New VendorAppealHearing With {.ID = ID, .VendorID = VendorID, .RequestedDate = Date.Today,
                                                                      .HearingOutcome = If(Decided, New Lookup.HearingOutcome With {.ID = 1, .Name = "Upheld"}, Nothing)})
    End Function

    Public Function IsCompletelyAppealed(VendorID As Integer) As Boolean
        Return Vendor.GetVendor(VendorID).IsCompletelyAppealed
    End Function

    ''' <summary>Saves the evaluation with the suggested (or else the next best) peer group chosen, as PeerGroupEvaluation does.</summary>
    Public Sub MassPeerGroupUpdate(VendorID As Integer, SuggestedPeerGroupID As Integer, NextBestPeerGroupID As Integer, ChooseSuggested As Boolean)
        ' The list holds this vendor alone, and exactly one of SelectedSuggested and
        ' SelectedNextBest is True, chosen by ChooseSuggested.
        Vendor.MassPeerGroupUpdate(New List(Of MassPeerGroupEvalItem) From {New MassPeerGroupEvalItem With {.VendorID = VendorID,
            .SuggestedPeerGroupID = SuggestedPeerGroupID, .NextBestPeerGroupID = NextBestPeerGroupID, .SelectedSuggested = ChooseSuggested, .SelectedNextBest = Not ChooseSuggested}})
    End Sub

    ''' <summary>(the vendor's current peer group, vendors in the first group, vendors in the second).</summary>
    Public Function PeerGroupAssignment(VendorID As Integer, FirstPeerGroupID As Integer, SecondPeerGroupID As Integer) As Tuple(Of Integer, Integer, Integer)
        ' Both counts are read after the update, so a vendor still counted in the old group would
        ' show as 1 instead of 0.
        Return Tuple.Create(Vendor.GetCurrentPeerGroupAssignment(VendorID).PeerGroupID, PeerGroup.GetVendorCountByPeerGroup(FirstPeerGroupID), PeerGroup.GetVendorCountByPeerGroup(SecondPeerGroupID))
    End Function

    Public Sub SavePriceSurvey(VendorID As Integer, EffectiveDate As Date)
        ' Every survey is submitted and dated today. Only EffectiveDate differs, and the test
        ' expects it to decide Active for a past date and Pending for a future one.
        PriceSurvey.SavePriceSurvey(New PriceSurvey With {.VendorID = VendorID, .SurveyDate = Date.Today, .EffectiveDate = EffectiveDate, .PriceSurveyStatusID = PriceSurvey.SubmittedStatusID})
    End Sub

    ''' <summary>The standings of the vendor's surveys the search finds, in effective-date order.</summary>
    Public Function SearchPriceSurveys(VendorID As Integer, Standing As PriceSurvey.PriceSurveyStatusesDisplay) As String()
        ' Ordering by EffectiveDate makes the output order fixed, which the array comparison in
        ' the test needs.
        Return PriceSurvey.SearchPriceSurveys(New PriceSurveySearch With {.VendorID = VendorID, .PriceSurveyStatusDisplayValue = Standing}).
            OrderBy(Function(r) r.EffectiveDate).Select(Function(r) r.PriceSurveyStatusDisplay).ToArray()
    End Function

    ''' <summary>Saves an analysis of the vendor and creates its investigation, as VendorRiskAnalysis does; returns the analysis ID.</summary>
    Public Function SaveRiskAnalysisAndInvestigate(VendorID As Integer) As Integer
        ' The analysis has one row for the vendor and no settings ID. SaveRiskAnalysis runs first
        ' so the analysis has the ID that CreateInvestigations and the caller then use.
        Dim analysis As New VendorRiskAnalysis With {.AnalysisDate = Date.Today,
            .VendorToVendorRiskAnalysis = New List(Of VendorToVendorRiskAnalysis) From {New VendorToVendorRiskAnalysis With {.VendorID = VendorID}}}
        analysis.SaveRiskAnalysis()
        analysis.CreateInvestigations(New List(Of Integer) From {VendorID})
        Return analysis.ID
    End Function

    Public Function IsRowUnderInvestigation(VendorRiskAnalysisID As Integer, VendorID As Integer) As Boolean
        Return VendorRiskAnalysis.GetVendorToVendorRiskAnalysisByRiskAnalysisID(VendorRiskAnalysisID, VendorID).UnderInvestigation
    End Function

    Public Sub SaveFISetting(FoodInstrumentTypeIDs As Integer())
        ' The setting is effective today, with one link per food instrument type in the order
        ' given. An empty array saves a setting with no types.
        Dim setting As New VendorRiskAnalysisFISetting With {.EffectiveDate = Date.Today}
        For Each typeID In FoodInstrumentTypeIDs
            setting.VendorRiskAnalysisFISettingsToFoodInstrumentTypes.Add(New VendorRiskAnalysisFISettingsToFoodInstrumentType With {.FoodInstrumentTypeID = typeID})
        Next
        setting.Save()
    End Sub

    Public Function CurrentFITypeIDs() As Integer()
        Return VendorRiskAnalysis.GetCurrentFITypeSettings().VendorRiskAnalysisFISettingsToFoodInstrumentTypes.Select(Function(t) t.FoodInstrumentTypeID).ToArray()
    End Function

    Public Sub SaveRebateContract(ContractNumber As String, FoodSubcategoryID As Integer)
        ' The contract runs from today for a year, with one detail for the subcategory and no
        ' supplier or rebate amount set.
        RebateContract.SaveOrUpdateRebateContract(New RebateContract With {.ContractId = ContractNumber, .ContractStartDate = Date.Today, .ContractEndDate = Date.Today.AddYears(1),
            .RebateContractDetails = New List(Of RebateContractDetail) From {New RebateContractDetail With {.FoodSubcategoryID = FoodSubcategoryID}}})
    End Sub

    Public Function ContractsForSubcategory(FoodSubcategoryID As Integer) As String()
        Return RebateContractSubcatData.SearchRebateContractsForSubcategory(FoodSubcategoryID).Select(Function(c) c.ContractId).ToArray()
    End Function

    ''' <summary>
    ''' A rebate contract of the supplier for the seeded 'Milk-based infant formula' (4105, 104 fl oz a can) at 2.00 a can
    ''' and an instrument paid on PaidDate with a line of Ounces of it; the purchase line of the rebate invoice detail file
    ''' of the day: "cans|rebate per can|rebate" (the error when there is no file).
    ''' </summary>
    Public Function PaidFormulaRebateLine(FormulaSupplierID As Integer, ContractNumber As String, PaidDate As Date, Ounces As Integer) As String
        ' The contract starts a month before PaidDate and runs a year past it, and the detail's
        ' 2.00 rebate takes effect at the same start. The paid date therefore falls inside both.
        RebateContract.SaveOrUpdateRebateContract(New RebateContract With {.ContractId = ContractNumber, .FormulaSupplierID = FormulaSupplierID, .ContractStartDate = PaidDate.AddMonths(-1), .ContractEndDate = PaidDate.AddYears(1),
            .RebateContractDetails = New List(Of RebateContractDetail) From {New RebateContractDetail With {.FoodSubcategoryID = 4105, .RebateAmount = 2D, .EffectiveStartDate = PaidDate.AddMonths(-1)}}})
        ' Call is needed because a VB statement cannot begin with New. The instrument is issued
        ' twelve days and first used ten days before PaidDate, then paid 30.00 on PaidDate with
        ' Ounces of subcategory 4105 as its quantity.
        Call New FoodInstrument With {.ClinicID = 1, .FirstUseDate = PaidDate.AddDays(-10), .IssuedDate = PaidDate.AddDays(-12), .PaidAmount = 30D, .PaidDate = PaidDate,
            .FoodInstrumentDetails = New List(Of FoodInstrumentDetail) From {New FoodInstrumentDetail With {.FoodSubcategoryID = 4105, .Quantity = Ounces}}}.Save(0)
        Dim data As String = Nothing, errorDescription As String = Nothing, asEBT As Boolean
        ' The file covers the day before PaidDate through PaidDate. When generation fails, the
        ' error text is returned instead, so the test's string comparison shows why.
        If Not RebateInvoiceDetail.GenerateRebateInvoiceDetailFile(PaidDate.AddDays(-1), PaidDate, False, FormulaSupplierID, ContractNumber, 0, data, errorDescription, asEBT) Then Return errorDescription
        ' Takes the second non-empty line, splits it on tabs and drops its first two fields. For
        ' example, "a TAB b TAB 3.5 TAB 2.00 TAB 7.00" gives "3.5|2.00|7.00". CRLF is listed
        ' before LF, so both line endings split cleanly.
        Return String.Join("|", data.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)(1).Split(CChar(vbTab)).Skip(2))
    End Function

    ''' <summary>Saves an invoice numbered as PreviewRebateInvoice numbers it; returns its number.</summary>
    Public Function SaveRebateInvoice(LastRedemptionDate As Date) As String
        ' The number is taken from LastRedemptionDate before saving. Per the test it is the year
        ' and month followed by a two-digit sequence; for example, 2026-03-31 after one March
        ' invoice gives 202603-02.
        Dim invoice As New RebateInvoice With {.LastRedemptionDate = LastRedemptionDate, .InvoiceNumber = RebateInvoice.GetNextRebateContractInvoiceNumber(LastRedemptionDate)}
        Return RebateInvoice.SaveOrUpdateRebateInvoice(invoice, Nothing, False).InvoiceNumber
    End Function

    Public Sub SaveRebateInvoiceAdjustment(RebateInvoiceID As Integer, Amount As Decimal)
        RebateInvoiceAdjustment.SaveRebateInvoiceAdjustment(New RebateInvoiceAdjustment With {.RebateInvoiceID = RebateInvoiceID, .Amount = Amount, .AdjustmentDate = Date.Today})
    End Sub

    Public Function RebateInvoiceAdjustmentAmount(RebateInvoiceID As Integer) As Decimal
        Return RebateInvoiceAdjustment.GetRebateInvoiceAdjustmentByRebateInvoiceID(RebateInvoiceID).Amount
    End Function

    ''' <summary>A vendor of the seeded local agency with an owner, a phone and an address; disqualified or authorized.</summary>
    Public Function SaveSearchableVendor(Name As String, OwnerLastName As String, Phone As String, Street As String, Disqualified As Boolean) As Integer
        ' The authorization status is set to 8 when Disqualified is true and 1 otherwise, before
        ' Save. The owner's names are set on VendorOwner directly, with no Person.
        Dim v As New Vendor With {.Name = Name, .LocalAgencyID = 1, .Phone = New Phone With {.Number = Phone},
                                  .CurrentVendorAuthorization = New VendorAuthorization With {.VendorAuthorizationStatusID = If(Disqualified, 8, 1)}}
        v.Save(1, New Address With {.StreetAddress1 = Street, .ZipCode = "80202"}, New VendorOperation(), New List(Of HoursOfOperation),
               New List(Of VendorOwner) From {New VendorOwner With {.FirstName = "Pat", .LastName = OwnerLastName}}, Nothing, Nothing, False, False, Nothing)
        Return v.ID
    End Function

    Public Function FindVendors(Name As String, Optional Status As Integer = 0, Optional OwnerLastName As String = Nothing, Optional Phone As String = Nothing,
                                Optional Address As String = Nothing, Optional HighRisk As Boolean = False) As Integer()
        ' Status 0 sends an empty status list, which the tests use as "no status filter". Results
        ' come in pages of up to 100 rows, starting from the first.
        Return Vendor.SearchVendors(New VendorSearchFilter With {.VendorName = Name, .VendorStatusIDs = If(Status = 0, New List(Of Integer), New List(Of Integer) From {Status}),
            .OwnerLastName = OwnerLastName, .Phone = Phone, .Address = Address, .HighRisk = HighRisk, .StartRow = 1, .RecordsPerPage = 100}).Select(Function(r) r.VendorID).ToArray()
    End Function

    Public Function StatusShown(VendorID As Integer) As String
        ' The vendor is looked up again by its name in a one-row page, and Single throws when that
        ' page is empty.
        Return Vendor.SearchVendors(New VendorSearchFilter With {.VendorName = Vendor.GetVendor(VendorID).Name, .StartRow = 1, .RecordsPerPage = 1}).Single().StatusDisplay
    End Function

    ''' <summary>Marks the vendor high risk as the high-risk indication popup does.</summary>
    Public Sub MarkHighRisk(VendorID As Integer)
        ' The record takes effect a minute before now and expires in 30 days, so the present
        ' moment falls within its span when the search runs.
        VendorHighRisk.InsertOrUpdateHighRisk(New VendorHighRisk With {.VendorID = VendorID, .EffectiveDate = Date.Now.AddMinutes(-1), .ExpirationDate = Date.Today.AddDays(30), .AssignmentComment = "Complaints"})
    End Sub

    ''' <summary>Two complaints about a new vendor, then an analysis weighing complaints (2 or more: 4) with a total threshold of 3: "score flagged".</summary>
    Public Function ComplaintRiskScore(Name As String) As String
        ' Reuses SaveSearchableVendor with an empty phone and authorized status. The name must be
        ' unique, because the analysis row is picked by this vendor's ID with Single.
        Dim id = SaveSearchableVendor(Name, "Any", "", "2 Elm St", Disqualified:=False)
        For i = 1 To 2
            ' Each issue names the vendor as complainee and is dated today, so both fall in the
            ' analysis's seven-day window.
            DataServicesFactory.GetCommonDataService().InsertOrUpdateCustomerServiceIssue(New CustomerServiceIssue With {.IncidentDate = Date.Today, .Description = "Overcharged",
                .CustomerServiceIssueComplainee = New CustomerServiceIssueParty With {.IsComplaintee = True, .VendorID = id}})
        Next
        ' The settings are not saved but passed inline through the filter. Only the complaints
        ' indicator is active, so its weight is the whole score.
        Dim settings As New VendorRiskAnalysisSetting With {.MultipleParticipantComplaintsActive = True, .MultipleParticipantComplaintsThreshold = 2, .MultipleParticipantComplaintsWeight = 4, .TotalRiskScoreThreshold = 3}
        Dim row = VendorRiskAnalysis.RunAnalysis(New VendorHighRiskAnalysisFilter With {.StateID = 1, .StartDate = Date.Today.AddDays(-7), .EndDate = Date.Today, .Settings = settings}).Single(Function(r) r.VendorID = id)
        ' The "0" format prints the score without decimals, so 4 reads "4", and HighRiskFlag
        ' prints as True or False.
        Return row.TotalHighRiskAssessment.ToString("0") & " " & row.HighRiskFlag
    End Function

    ''' <summary>Defines a peer group of vendors with at least that many registers, as DefinePeerGroup saves it; returns its ID.</summary>
    Public Function DefinePeerGroup(Name As String, MinRegisters As Decimal) As Integer
        ' The criteria range from MinRegisters to 99 registers, and SavePeerGroup's return value
        ' is taken as the new group's ID.
        Return PeerGroup.SavePeerGroup(New PeerGroup With {.Name = Name}, New PeerGroupCriteria With {.NumberOfRegistersMinRange = MinRegisters, .NumberOfRegistersMaxRange = 99D})
    End Function

    Public Function PeerGroupWithRegisters(PeerGroupID As Integer) As Tuple(Of String, Decimal)
        ' The name and the criteria come from two separate lists, each matched to the group with
        ' Single.
        Return Tuple.Create(PeerGroup.GetAllPeerGroups().Single(Function(g) g.ID = PeerGroupID).Name,
                            PeerGroup.GetCriteriaForAllPeerGroups().Single(Function(c) c.PeerGroupID = PeerGroupID).NumberOfRegistersMinRange)
    End Function

    ''' <summary>Assigns the vendor to the group from today on, as PeerGroupAssignment saves it.</summary>
    Public Sub AssignPeerGroup(VendorID As Integer, PeerGroupID As Integer)
        Dim assignment As New PeerGroupAssignment With {.VendorID = VendorID, .PeerGroupID = PeerGroupID, .StartDate = Date.Today}
        ' The assignment starts today, which is what GetCurrentPeerGroupAssignment must then
        ' report as current.
        assignment.Save()
    End Sub

    ''' <summary>(the vendor's current peer group, how many vendors that group has).</summary>
    Public Function CurrentPeerGroupAndCount(VendorID As Integer, PeerGroupID As Integer) As Tuple(Of Integer, Integer)
        Return Tuple.Create(Vendor.GetCurrentPeerGroupAssignment(VendorID).PeerGroupID, PeerGroup.GetVendorCountByPeerGroup(PeerGroupID))
    End Function

    ''' <summary>Stores a new hearing of the vendor as VendorAppeal stores the one its popup hands over; returns its ID.</summary>
    Public Function SaveAppealHearing(VendorID As Integer, OfficerLastName As String, Location As String) As Integer
        ' The hearing has no ID, so a new one is stored, with today as both requested and
        ' scheduled date.
        Return VendorAppealHearing.Save(New VendorAppealHearing With {.VendorID = VendorID, .RequestedDate = Date.Today, .ScheduledDate = Date.Today,
                                                                      .OfficerLastName = OfficerLastName, .OfficerFirstName = "Judge", .OfficerID = "A-1", .Location = Location})
    End Function

    Public Function AppealHearings(VendorID As Integer) As Tuple(Of Integer, String, String)()
        Return VendorAppealHearing.GetVendorAppealHearings(VendorID).Select(Function(h) Tuple.Create(h.ID, h.OfficerLastName, h.Location)).ToArray()
    End Function

    ''' <summary>Saves a new visit to the vendor for its authorization, as VendorMonitoringVisit does; returns its ID.</summary>
    Public Function SaveMonitoringVisit(VendorID As Integer) As Integer
        Dim visit As New MonitoringVisit With {.VendorID = VendorID, .DateOfVisit = Date.Today}
        ' The visit is saved first so it has an ID. The authorization is then reread by ID, given
        ' that visit ID and stored, linking the two.
        visit.Save()
        Dim authorization = VendorAuthorization.GetVendorAuthorization(Vendor.GetVendor(VendorID).CurrentVendorAuthorization.ID)
        authorization.VendorMonitoringVisitID = visit.ID
        VendorAuthorization.UpdateVendorAuthorization(authorization)
        Return visit.ID
    End Function

    ''' <summary>Stores the visit as MonitoringVisitClosure closes it.</summary>
    Public Sub CloseMonitoringVisit(ID As Integer)
        Dim visit = MonitoringVisit.GetMonitoringVisitByID(ID)
        ' The visit is completed now, with assessment 1 and closing user 1. The test expects this
        ' to end HasExistingOpenMonitoringVisit.
        visit.CompletedDate = Date.Now
        visit.ctMonitoringVisitAssessmentID = 1
        visit.ClosedByAppUserID = 1
        visit.Save()
    End Sub

    ''' <summary>(whether the vendor has an open visit, its authorization's visit).</summary>
    Public Function OpenVisitAndAuthorizationVisit(VendorID As Integer) As Tuple(Of Boolean, Integer)
        Dim v = Vendor.GetVendor(VendorID)
        Return Tuple.Create(v.HasExistingOpenMonitoringVisit, VendorAuthorization.GetVendorAuthorization(v.CurrentVendorAuthorization.ID).VendorMonitoringVisitID)
    End Function

    ''' <summary>Saves a buy with one food instrument in the vendor's open investigation, as ComplianceBuy does; returns its ID.</summary>
    Public Function SaveComplianceBuy(VendorID As Integer, ReceiptTotal As Decimal) As Integer
        Dim opened As New Investigation With {.VendorID = VendorID, .OpenedDate = Date.Today, .lkInvestigationStatusID = 1}
        ' The investigation, opened today with status 1, is saved before the buy is built, and
        ' GetExistingOpenInvestigation supplies the ID the buy carries.
        opened.Save()
        Dim buy As New ComplianceBuy With {.VendorID = VendorID, .BuyDate = Date.Today, .InvestigationID = Investigation.GetExistingOpenInvestigation(VendorID).ID,
                                           .ComplianceBuyDetails = New List(Of ComplianceBuyDetail) From {New ComplianceBuyDetail With {.FoodInstrumentID = 4001, .ReceiptTotalAmount = ReceiptTotal}}}
        buy.Save()
        Return buy.ID
    End Function

    Public Sub CompleteComplianceBuy(ID As Integer)
        Dim buy = ComplianceBuy.GetComplianceBuy(ID)
        ' Completion date and user are set on the reread buy, which is then saved again under its
        ' ID.
        buy.CompletedDate = Date.Now
        buy.CompletedByAppUserID = 1
        buy.Save()
    End Sub

    ''' <summary>(whether the vendor has an open compliance buy, the buy's receipt total).</summary>
    Public Function OpenBuyAndReceiptTotal(VendorID As Integer, ID As Integer) As Tuple(Of Boolean, Decimal)
        ' Sums ReceiptTotalAmount over the buy's details; with its single detail, this equals the
        ' ReceiptTotal it was saved with.
        Return Tuple.Create(Vendor.GetVendor(VendorID).HasExistingOpenComplianceBuy, ComplianceBuy.GetComplianceBuy(ID).ComplianceBuyDetails.Sum(Function(d) d.ReceiptTotalAmount))
    End Function

    ''' <summary>Disqualifies the vendor from today for that many months, as VendorDisqualificationManagement does.</summary>
    Public Sub Disqualify(VendorID As Integer, Months As Integer)
        ' The disqualification ends Months after today. The test expects the authorization's
        ' expiration to equal this end.
        Dim disqualification As New VendorDisqualification With {.VendorID = VendorID, .DisqualificationDate = Date.Today, .EndDate = Date.Today.AddMonths(Months), .Reason = "Overcharging"}
        disqualification.Save()
    End Sub

    ''' <summary>(the vendor's authorization status, its end, how many disqualifications it has).</summary>
    Public Function AuthorizationStatusEndAndDisqualifications(VendorID As Integer) As Tuple(Of Integer, Date, Integer)
        Dim authorization = Vendor.GetVendor(VendorID).CurrentVendorAuthorization
        Return Tuple.Create(authorization.VendorAuthorizationStatusID, authorization.ExpirationDate, VendorDisqualification.GetVendorDisqualifications(VendorID).Count)
    End Function

    ''' <summary>The Banking step of the checklist VendorAuthorization shows while the vendor is reauthorizing: (system step, finished, comment).</summary>
    Public Function ReauthorizationChecklist(VendorID As Integer) As Tuple(Of Integer, Boolean, String)()
        ' Keeps only the step whose system step is Banking, and GetValueOrDefault turns a missing
        ' system step ID into 0.
        Return VendorAuthorization.GetVendorAuthorizationSteps(Vendor.GetVendor(VendorID).ReauthorizationVendorAuthorization.ID).
            Where(Function(s) s.SystemDefinedVendorAuthorizationStepID = VendorAuthorization.SystemVendorAuthorizationSteps.Banking).
            Select(Function(s) Tuple.Create(s.SystemDefinedVendorAuthorizationStepID.GetValueOrDefault(), s.IsFinished, s.Comment)).ToArray()
    End Function

    ''' <summary>Completes the Banking step of the reauthorization's checklist as VendorAuthorization does; True when a step was finished.</summary>
    Public Function CompleteReauthorizationBankingStep(VendorID As Integer, Comment As String) As Boolean
        ' UpdateVendorAuthorizationStep returns a tuple, and only its Item1 is passed back to the
        ' test.
        Return VendorAuthorization.UpdateVendorAuthorizationStep(Vendor.GetVendor(VendorID).ReauthorizationVendorAuthorization.ID, VendorAuthorization.SystemVendorAuthorizationSteps.Banking, Comment).Item1
    End Function

End Class
