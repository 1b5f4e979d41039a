''' <summary>
''' Prepare Food Instruments: Issue, Sign Later, then the Delayed Signature List signs, through the model's business objects
''' against the stand-in.
''' </summary>
<Collection("DataServices")>
Public Class SignLaterAndFormulaWizardTests

    Private ReadOnly m_Client As SignLaterAndFormulaWizardClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of SignLaterAndFormulaWizardClient)()
    End Sub

    ''' <summary>
    ''' Two months of a woman, an infant and a child wait for the signature (6), the page opened again issues none, the
    ''' Delayed Signature List's signing counts 6 participations (each member and month once) and leaves none waiting.
    ''' </summary>
    <Fact>
    Public Sub SignedLaterMonthsAreIssuedOnce()
        Assert.Equal("6 waiting|0 again|6 counted, 6 distinct|0 waiting|0 again", m_Client.IssueSignLaterThenSignOnTheList(FoodClassificationIDs:={2, 10, 21}))
    End Sub

End Class

''' <summary>The calls of SignLaterAndFormulaWizardTests, made in the client's domain.</summary>
Public Class SignLaterAndFormulaWizardClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' A certified family (FoodClassificationIDs in member order), its issuance day 1, is issued two months as the page does: a month holds the
    ''' members with neither a participation nor a delayed-signature participation of theirs (its individual, as the page
    ''' filters them) in it, an instrument a month; Sign Later stores each participation with its month's instrument.
    ''' Issued again, then signed on the Delayed Signature List (the family's unsigned instruments, the clinic's entries of
    ''' them) and issued again; answers the waiting, counted (and distinct member-months) and issued counts.
    ''' </summary>
    Public Function IssueSignLaterThenSignOnTheList(FoodClassificationIDs As Integer()) As String
        Dim members As New List(Of Individual) From {
            New Woman With {.FirstName = "Wyn", .LastName = "SignLater54", .DateOfBirth = #1994-06-07#, .IsWoman = True, .WicCategory = WicCategory.Breastfeeding},
            New Child With {.FirstName = "Ian", .LastName = "SignLater54", .DateOfBirth = Date.Today.AddMonths(-2), .IsChild = True, .WicCategory = WicCategory.Infant},
            New Child With {.FirstName = "Cy", .LastName = "SignLater54", .DateOfBirth = #2023-04-05#, .IsChild = True, .WicCategory = WicCategory.Child}}
        Dim family = Tormevo.Model.Family.GetFamily(MonthEndCountAndParticipationsClient.SaveCertifiedFamily(members, FoodClassificationIDs).ID)
        family.IssuanceDay = 1
        family.UpdateFamilyIssuanceDay(False)
        Dim day As New FamilyIssuanceDay(FoodIssuance.GetFamilyIssuanceDays(family.ID)(0).IssuanceDay)
        Dim first, last As Date
        day.DetermineCurrentMonthIssuanceDays(first, last)
        Dim months = {Tuple.Create(first, last), day.GetNextFoodIssuanceAggregationDates(first, last)}
        Dim issued = FoodIssuance.GetEligibleFoodInstrumentIssuanceMembers(family)
        Dim prescriptions = FoodPrescription.GetFoodPrescriptions(issued.Select(Function(m) m.Individual.ID).ToList(), months.Select(Function(m) m.Item1).ToList())

        Dim issue = Function() As Integer
                        Dim onRecord = FoodIssuance.GetCurrentFoodInstrumentParticipations(family.ID)
                        Dim waiting = DelayedSignatureParticipation.CreateDelayedSignatureParticipations(DelayedSignatureFoodInstrumentParticipation.GetDelayedSignatureFoodInstrumentParticipations(family.ID))
                        Dim entries As New List(Of DelayedSignatureFoodInstrumentParticipation)
                        For Each span In months
                            Dim monthID = ParticipationMonth.GetParticipationMonth(span.Item2).ID
                            Dim monthly = issued.Where(Function(m) Not onRecord.Any(Function(p) p.IndividualID = m.Individual.ID AndAlso p.OperationalParticipationMonthID = monthID) AndAlso
                                                           Not waiting.Any(Function(p) p.DelayedSignatureIndividual.ID = m.Individual.ID AndAlso p.OperationalParticipationMonthID = monthID AndAlso Not p.IsDeleted)).ToList()
                            Dim foods = FoodIssuance.AggregateMonthlyFoodPrescriptions(monthly, prescriptions, span.Item1, False)
                            If foods.Count = 0 Then Continue For
                            Dim parameter As New FoodIssuanceParameter With {.ClinicID = 1}
                            parameter.FoodInstrumentsNormal.Add(New FoodInstrument With {.FamilyID = family.ID, .ClinicID = 1, .FirstUseDate = span.Item1, .LastUseDate = span.Item2, .IssuedDate = Date.Now,
                                .ctFICreationStatusID = Lookup.FICreationStatusEnum.Issued, .FoodInstrumentDetails = foods.Select(Function(a) New FoodInstrumentDetail With {.FoodSubcategoryID = a.FoodSubCategory.ID, .Quantity = a.Quantity}).ToList()})
                            Dim fi = FoodIssuanceParameter.ReplacementIssuance(1, New List(Of FoodIssuanceParameter) From {parameter}).Single().IssuedFoodInstruments.Single()
                            entries.AddRange(monthly.Select(Function(m) New DelayedSignatureFoodInstrumentParticipation With {.FoodInstrument = fi, .FoodInstrumentID = fi.ID,
                                .DelayedSignatureParticipation = New DelayedSignatureParticipation With {.OperationalParticipationMonthID = monthID, .ParticipationMonthID = monthID,
                                .IndividualID = m.Individual.ID, .ClinicID = 1, .FoodClassificationID = m.RetrieveFoodPrescription(span.Item1).FoodClassificationID}}))
                        Next
                        DelayedSignatureFoodInstrumentParticipation.SaveorUpdatedelayedSignatureParticipationtoFoodinstruments(entries)
                        Return entries.Count
                    End Function
        Dim result = issue() & " waiting|" & issue() & " again|"

        Dim instruments = FoodIssuance.GetAllDelayedSignatureFoodInstruments().Where(Function(fi) Nullable.Equals(fi.FamilyID, family.ID)).ToList()
        Dim listed = DelayedSignatureFoodInstrumentParticipation.GetDelayedSignatureFoodInstrumentParticipationsByClinicID(1).FindAll(Function(e) instruments.Any(Function(fi) fi.ID = e.FoodInstrumentID))
        Dim signature As New Signature With {.LocalFilePath = "Signature_" & family.ID & ".png", .DateTimeCaptured = Date.Now}
        signature.Save()
        FoodIssuance.SignFoodInstruments(signature.ID, instruments, DelayedSignatureParticipation.CreateDelayedSignatureParticipations(listed))
        Dim counted = FoodIssuance.GetCurrentFoodInstrumentParticipations(family.ID)
        Return result & counted.Count & " counted, " & counted.Select(Function(p) p.IndividualID & "/" & p.OperationalParticipationMonthID).Distinct().Count() & " distinct|" &
            DelayedSignatureFoodInstrumentParticipation.GetDelayedSignatureFoodInstrumentParticipations(family.ID).Count & " waiting|" & issue() & " again"
    End Function

End Class
