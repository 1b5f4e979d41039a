''' <summary>
''' Prepare Food Instruments with the issuance frequency changed in its popup, a member's attendance unticked and Issue
''' pressed twice, then the family's breastfeeding woman at a class and re-applying, through the model's business objects
''' against the stand-in.
''' </summary>
<Collection("DataServices")>
Public Class IssuanceFrequencyAndAttendanceTests

    Private ReadOnly m_Client As IssuanceFrequencyAndAttendanceClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of IssuanceFrequencyAndAttendanceClient)()
    End Sub

    ''' <summary>
    ''' "Every 2 months": the family and the cached family carry it; two months hold the foods of the members ticked attended
    ''' (not the unticked child), an instrument each, signed with both months' participations of each; Issue again on the
    ''' page left open makes none; a topic for breastfeeding women enables the woman's attendance; she may re-apply as a woman.
    ''' </summary>
    <Fact>
    Public Sub TwoMonthsOfTheAttendedMembersAreIssuedOnce()
        Assert.Equal("2|2|Whole milk 4, Breakfast cereal 36, Milk-based infant formula 806|Whole milk 4, Breakfast cereal 36, Milk-based infant formula 806|" &
                     "Bea 2, Ian 2, Cy 0|0 again|Bea|Pregnant, Breastfeeding, Postpartum",
                     m_Client.ChangeFrequencyUntickAndIssueTwice(FoodClassificationIDs:={2, 10, 21}))
    End Sub

End Class

''' <summary>The calls of IssuanceFrequencyAndAttendanceTests, made in the client's domain.</summary>
Public Class IssuanceFrequencyAndAttendanceClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' A new family of a breastfeeding woman, an infant and a child, certified and prescribed their packages' foods
    ''' (FoodClassificationIDs in member order), opened from the cache; its popups save issuance day 1 and "Every 2 months".
    ''' The page prepares four months and issues as it does: a month holds the foods of the members attended (the family box
    ''' ticked, the child's then unticked) whose frequency covers it and who have no participation on record in it (read when
    ''' Issue is pressed), an instrument a month with food, printed and signed with the members' participations. Answers the
    ''' frequency's months (family, cached family), the instruments' foods, each member's participation months, the
    ''' instruments of a second Issue, the members whose attendance a breastfeeding topic enables, and the categories
    ''' re-application offers a woman.
    ''' </summary>
    Public Function ChangeFrequencyUntickAndIssueTwice(FoodClassificationIDs As Integer()) As String
        Dim members As New List(Of Individual) From {
            New Woman With {.FirstName = "Bea", .LastName = "Frequency48", .DateOfBirth = #1994-06-07#, .IsWoman = True, .WicCategory = WicCategory.Breastfeeding},
            New Child With {.FirstName = "Ian", .LastName = "Frequency48", .DateOfBirth = Date.Today.AddMonths(-2), .IsChild = True, .WicCategory = WicCategory.Infant},
            New Child With {.FirstName = "Cy", .LastName = "Frequency48", .DateOfBirth = #2023-04-05#, .IsChild = True, .WicCategory = WicCategory.Child}}
        Dim created = MonthEndCountAndParticipationsClient.SaveCertifiedFamily(members, FoodClassificationIDs)
        Dim family = Cache.Retrieve(Of Family)(created.ID)
        family.IssuanceDay = 1
        family.UpdateFamilyIssuanceDay(False)
        family.IssuanceFrequencyID = 2
        family.UpdateIssuanceFrequency()
        Dim frequency = family.IssuanceFrequency.NumberOfMonths & "|" & Cache.Retrieve(Of Family)(family.ID).IssuanceFrequency.NumberOfMonths

        Dim day As New FamilyIssuanceDay(FoodIssuance.GetFamilyIssuanceDays(family.ID)(0).IssuanceDay)
        Dim first, last As Date
        day.DetermineCurrentMonthIssuanceDays(first, last)
        Dim months As New List(Of Tuple(Of Date, Date)) From {Tuple.Create(first, last)}
        While months.Count < 4
            months.Add(day.GetNextFoodIssuanceAggregationDates(months.Last().Item1, months.Last().Item2))
        End While
        Dim issued = FoodIssuance.GetEligibleFoodInstrumentIssuanceMembers(family)
        issued.ForEach(Sub(m) m.FirstBenefitProration = FoodIssuance.GetFirstMonthBenefitProration(day.IssuanceDay))
        Dim attended = issued.Where(Function(m) m.Individual.ID <> members(2).ID).ToList()
        Dim prescriptions = FoodPrescription.GetFoodPrescriptions(issued.Select(Function(m) m.Individual.ID).ToList(), months.Select(Function(m) m.Item1).ToList())
        FoodAlternatingQuantity.ApplyAlternatingQuantityRules(prescriptions, months.Select(Function(m) m.Item2).ToList())

        Dim issue = Function() As List(Of FoodInstrument)
                        Dim onRecord = FoodIssuance.GetCurrentFoodInstrumentParticipations(family.ID)
                        Dim parameter As New FoodIssuanceParameter With {.ClinicID = 1}
                        For Each span In months
                            Dim index = months.IndexOf(span), monthID = ParticipationMonth.GetParticipationMonth(span.Item2).ID
                            Dim monthly = attended.Where(Function(m) index < m.IssuanceFrequency.NumberOfMonths AndAlso Not onRecord.Any(Function(p) p.IndividualID = m.Individual.ID AndAlso p.OperationalParticipationMonthID = monthID)).ToList()
                            Dim foods = FoodIssuance.AggregateMonthlyFoodPrescriptions(monthly, prescriptions, span.Item1, index = 0)
                            If foods.Count = 0 Then Continue For
                            parameter.FoodInstrumentsNormal.Add(New FoodInstrument With {.FamilyID = family.ID, .ClinicID = 1, .FirstUseDate = span.Item1, .LastUseDate = span.Item2, .IssuedDate = Date.Now,
                                .PrintName = family.ParentGuardian1.FullName, .FoodInstrumentDetails = foods.Select(Function(a) New FoodInstrumentDetail With {.FoodSubcategoryID = a.FoodSubCategory.ID, .Quantity = a.Quantity}).ToList()})
                            parameter.ParticipationsTemporaryStorage.AddRange(monthly.Select(Function(m) New DelayedSignatureParticipation With {.OperationalParticipationMonthID = monthID,
                                .ParticipationMonthID = monthID, .IndividualID = m.Individual.ID, .ClinicID = family.Clinic.ID, .FoodClassificationID = m.RetrieveFoodPrescription(span.Item1).FoodClassificationID}))
                        Next
                        If parameter.FoodInstrumentsNormal.Count = 0 Then Return parameter.FoodInstrumentsNormal
                        Dim instruments = FoodIssuanceParameter.ReplacementIssuance(1, New List(Of FoodIssuanceParameter) From {parameter}).Single().IssuedFoodInstruments
                        FoodInstrument.UpdatePrintDates(instruments)
                        Dim signature As New Signature With {.LocalFilePath = "Signature_" & family.ID & ".png", .DateTimeCaptured = Date.Now}
                        signature.Save()
                        FoodIssuance.SignFoodInstruments(signature.ID, instruments, parameter.ParticipationsTemporaryStorage)
                        Return instruments
                    End Function
        Dim foodsIssued = String.Join("|", issue().Select(Function(fi) String.Join(", ", fi.FoodInstrumentDetails.Select(Function(d) d.FoodSubcategory.Description & " " & d.Quantity))))
        Dim counted = FoodIssuance.GetCurrentFoodInstrumentParticipations(family.ID)
        Dim participations = String.Join(", ", members.Select(Function(m) m.FirstName & " " & counted.Where(Function(p) p.IndividualID = m.ID).Select(Function(p) p.OperationalParticipationMonthID).Distinct().Count()))
        Dim again = issue().Count & " again"

        ' A topic for breastfeeding women, as Nutrition Education Topic Maintenance saves it; Attendance and Issuance enables a
        ' member's box when the topic has the member's category, found by ID.
        Dim topic As New NutritionEducationTopic With {.Subject = "Breastfeeding women 48", .IsActive = True, .NutritionEducationTopicCategories = New List(Of NutritionEducationTopicCategory) From {
            New NutritionEducationTopicCategory With {.WicCategory = Configuration.Current.WICCategories.Single(Function(c) c.ID = WicCategory.Breastfeeding)}}}
        Assert.True(topic.SaveOrUpdateNutritionEducationTopic())
        Dim categories = NutritionEducationTopic.GetNutritionEducationTopicByID(topic.ID).NutritionEducationTopicCategories
        Dim enabled = issued.Where(Function(m) categories.Any(Function(c) c.ctWICCategoryID = Configuration.Current.WICCategories.Where(Function(w) w.ID = m.Individual.GetWICCategory()).Select(Function(w) w.ID).SingleOrDefault()))
        ' Re-application offers a woman the categories that are neither infant nor child.
        Dim reapplication = Configuration.Current.WICCategories.Where(Function(w) w.ID <> WicCategory.Infant AndAlso w.ID <> WicCategory.Child_Participant)
        Return frequency & "|" & foodsIssued & "|" & participations & "|" & again & "|" & String.Join(", ", enabled.Select(Function(m) m.Individual.FirstName)) & "|" &
            String.Join(", ", reapplication.Select(Function(w) w.Name))
    End Function

End Class
