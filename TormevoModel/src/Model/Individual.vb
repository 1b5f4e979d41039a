Namespace Tormevo.Model
    ''' <summary>
    ''' Individual record, as the view models read it.
    ''' </summary>
    <KnownType(GetType(Woman))>
    <KnownType(GetType(Child))>
    Public Class Individual
        Inherits ModelBase

        Public Property Family As Family
        Public Property Application As Application
        ''' <summary>"First Middle Last", made from the names.</summary>
        Public ReadOnly Property FullName As String
            Get
                Return FormatName(FirstName, MiddleName, LastName)
            End Get
        End Property
        Public Property IsFosterChild As Boolean
        Public Property IsWoman As Boolean
        Public Property DateOfBirth As Date
        Public Property IsChild As Boolean
        Public Property LastName As String
        Public Property FirstName As String
        Public Property ParticipantID As String
        Public Property FamilyID As Integer
        Public Property lkSpecialNeedID As Integer?
        Public Property MiddleName As String
        Public Property ActiveCertification As Certification
        Public Property IsCertified As Boolean
        Public Property IndividualRaces As List(Of IndividualRace)
        Public Property WicStatus As WicStatus
        Public Property SSN As String
        Public Property DietaryAgeCategory As Lookup.DietaryAgeCategory
        Public Property SpecialNeed As Lookup.SpecialNeed
        Public Property IsHighRisk As Boolean
        Public Property IsPhysicalPresence As Boolean
        Public Property MedicaidNumber As String
        Public Property Suffix As String
        Public Property Ethnicity As Lookup.Ethnicity
        Public Property PhysicalPresencelkExceptionReasonID As Integer?
        Public Property IsIndividualNeedsNutritionEducationIndividualAppointment As Boolean
        Public Property FosterCareEntryDate As Date
        Public Property ProofOfFosterCare As Lookup.ProofOfFosterCare
        Public Property ActiveCertificationDetails As CertificationDetail
        Public Property DeceasedDate As Date?
        Public Property FarmersMarketEBANumber As String
        Public Property FosterIncomeContact As IncomeContact
        ''' <summary>Whether the individual has ever been certified.</summary>
        Public Property IsEverCertified As Boolean

        ''' <summary>The first name followed by the middle initial, as food instruments print it ("Ann M").</summary>
        Public ReadOnly Property FirstNameMiddleInitial As String
            Get
                Return FormatName(FirstName, If(String.IsNullOrWhiteSpace(MiddleName), Nothing, MiddleName.Trim().Substring(0, 1)), Nothing)
            End Get
        End Property

        ''' <summary>"First Middle Last", leaving out the parts that are empty.</summary>
        Public Shared Function FormatName(FirstName As String, MiddleName As String, LastName As String) As String
            Return String.Join(" ", {FirstName, MiddleName, LastName}.Where(Function(part) Not String.IsNullOrWhiteSpace(part)).Select(Function(part) part.Trim()))
        End Function

        Public Shared Function GetIndividualFullName(IndividualID As Integer) As String
            Dim found As Individual = Family.GetIndividual(IndividualID)
            Return If(found Is Nothing, Nothing, FormatName(found.FirstName, found.MiddleName, found.LastName))
        End Function

        ''' <summary>The participants of those clinics in that month: certified for some day of it.</summary>
        Public Shared Function GetParticipantsByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of Individual)
            Return DataServicesFactory.GetFamilyDataservice().GetParticipantsByClinicIDList(Month, Year, ClinicIDs)
        End Function

        ''' <summary>The individual ID of that participant ID; 0 when there is none.</summary>
        Public Shared Function GetIDByParticipantID(ParticipantID As String) As Integer
            Return If(DataServicesFactory.GetFamilyDataservice().GetIndividualIDByParticipantID(ParticipantID), 0)
        End Function

        ''' <summary>The WIC category of a woman or child; a plain individual has none and throws.</summary>
        Public Function GetWICCategory() As WicCategory
            If TypeOf Me Is Woman Then Return DirectCast(Me, Woman).WicCategory
            If TypeOf Me Is Child Then Return DirectCast(Me, Child).WicCategory
            Throw New InvalidOperationException("Only a woman or a child has a WIC category.")
        End Function

        Public Function GetWICCategoryName() As String
            Return GetWICCategoryName(GetWICCategory().ToString())
        End Function

        ''' <summary>The display name of a WicCategory name, e.g. "NonNursingPostpartum" gives "Non Nursing Postpartum".</summary>
        Public Shared Function GetWICCategoryName(Category As String) As String
            Return DisplayName(Category)
        End Function

        ''' <summary>The display name of a WicStatus name, e.g. "Not_participating" gives "Not participating".</summary>
        Public Shared Function GetWICStatusName(Status As String) As String
            Return DisplayName(Status)
        End Function

        Private Shared Function DisplayName(Name As String) As String
            If String.IsNullOrEmpty(Name) Then Return Name
            Return Text.RegularExpressions.Regex.Replace(Name.Replace("_", " "), "(?<=[a-z])(?=[A-Z])", " ")
        End Function

        Public Function GetApplications() As List(Of Application)
            Return DataServicesFactory.GetFamilyDataservice().GetApplicationsByIndividualID(ID)
        End Function

        ''' <summary>The individual's dietary contacts, newest first.</summary>
        Public Function GetDietaryContactHistry() As List(Of DietaryContact)
            Return DataServicesFactory.GetFamilyDataservice().GetDietaryContactsByIndividualID(ID).OrderByDescending(Function(d) d.CreatedDate).ToList()
        End Function

        ''' <summary>The food instruments with formula first usable in that month, issued at the clinics.</summary>
        Public Shared Function GetFormulaIssuancesByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of FoodInstrument)
            Return DataServicesFactory.GetFamilyDataservice().GetFormulaIssuancesByClinicIDList(Month, Year, ClinicIDs)
        End Function

        ''' <summary>
        ''' The details of the individual's most recently started certification, with its WIC
        ''' category; Nothing when the individual was never certified.
        ''' </summary>
        Public Function GetRecentCertificationDetails() As CertificationDetail
            Dim recent = DataServicesFactory.GetCertificationDataService().GetCertificationsByIndividualID(ID).
                OrderByDescending(Function(c) c.StartDate).ThenByDescending(Function(c) c.ID).FirstOrDefault()
            If recent Is Nothing Then Return Nothing
            Return New CertificationDetail With {.ID = recent.ID, .StartDate = recent.StartDate, .EndDate = recent.EndDate, .IsHighRisk = recent.IsHighRisk,
                .PriorityLevelID = recent.ctPriorityLevelID, .UpdatedEndDate = recent.UpdatedEndDate, .WICCategoryID = recent.ctWICCategoryID,
                .WICCategory = If(recent.WicCategory, Configuration.Current.WICCategories?.FirstOrDefault(Function(w) w.ID = recent.ctWICCategoryID))}
        End Function

        ''' <summary>
        ''' Saves the new application of the individual in the family (its category and status as
        ''' set on it) and makes it the individual's current application; returns it as saved.
        ''' </summary>
        Public Function StartNewApplication(NewApplication As Application, Family As Family) As Application
            NewApplication.IndividualID = ID
            If NewApplication.WICCategory IsNot Nothing Then NewApplication.WICCategoryID = NewApplication.WICCategory.ID
            If NewApplication.ApplicationStatus IsNot Nothing Then NewApplication.ApplicationStatusID = NewApplication.ApplicationStatus.ID
            Dim saved = DataServicesFactory.GetCertificationDataService().SaveApplication(NewApplication)
            If Family IsNot Nothing Then
                Me.Family = Family
                FamilyID = Family.ID
            End If
            saved.Individual = Me
            Application = saved
            Return saved
        End Function

        ''' <summary>Starts the woman's new application in the WIC category of that ID.</summary>
        Public Function StartNewApplication(NewApplication As Application, Woman As Woman, WICCategoryID As Integer, Family As Family) As Application
            NewApplication.WICCategoryID = WICCategoryID
            If NewApplication.WICCategory Is Nothing OrElse NewApplication.WICCategory.ID <> WICCategoryID Then
                NewApplication.WICCategory = Configuration.Current.WICCategories?.FirstOrDefault(Function(w) w.ID = WICCategoryID)
            End If
            Return Woman.StartNewApplication(NewApplication, Family)
        End Function

        ''' <summary>
        ''' Sets the individual's WIC status again from the stored certifications after a change
        ''' (Action): certified while one runs today, expired when all have ended, pending
        ''' certification when there is none. The status is saved.
        ''' </summary>
        Public Sub ResetCertificationStatus(Action As WICStatusChangeAction)
            Dim certifications = GetAllPreviousCertificationsForIndividual()
            Dim today As Date = TormevoDate.Today.Date
            Dim running = certifications.FirstOrDefault(Function(c) c.StartDate.Date <= today AndAlso today <= c.EndDate.Date)
            ActiveCertification = running
            IsCertified = running IsNot Nothing
            If running IsNot Nothing Then
                WicStatus = If(running.TemporaryEndDate.HasValue, WicStatus.CertifiedTemped, WicStatus.Certified)
                IsEverCertified = True
            ElseIf certifications.Any() Then
                WicStatus = WicStatus.Expired
                IsEverCertified = True
            Else
                WicStatus = WicStatus.PendingCertification
            End If
            DataServicesFactory.GetFamilyDataservice().UpdateIndividualWicStatus(ID, WicStatus)
        End Sub

        ''' <summary>The individual as the CNDS person registry keeps persons.</summary>
        Public Function ToCndsPerson() As CndsPerson
            Dim sexCode As String = If(IsWoman, "F", If(TypeOf Me Is Child, DirectCast(Me, Child).Gender.ToString().Substring(0, 1), Nothing))
            Return New CndsPerson With {.IndividualId = ID, .ParticipantId = ParticipantID, .FirstName = FirstName, .LastName = LastName,
                .MiddleInitial = If(String.IsNullOrEmpty(MiddleName), Nothing, MiddleName.Substring(0, 1)), .NameSuffix = Suffix,
                .DateOfBirth = If(DateOfBirth = Date.MinValue, CType(Nothing, Date?), DateOfBirth), .SexCode = sexCode, .PrimarySSN = SSN,
                .RaceCodes = If(IndividualRaces Is Nothing, Nothing, String.Concat(IndividualRaces.Where(Function(r) r.Race IsNot Nothing).Select(Function(r) r.Race.ID.ToString()))),
                .Ethnicity = If(Ethnicity Is Nothing, Nothing, Ethnicity.ID.ToString()), .EthnicityName = Ethnicity?.Name}
        End Function

        ''' <summary>Registers the individual as a new person in the CNDS registry; the answer holds the person created, with its CNDS ID.</summary>
        Public Function CreatePersonInCnds() As CreateCndsPersonResponse
            Return DataServicesFactory.GetFamilyDataservice().CreatePersonInCnds(ToCndsPerson())
        End Function

        ''' <summary>The registry persons with the individual's first and last name and date of birth.</summary>
        Public Function SearchPersonInCnds() As SearchCndsPersonResponse
            Return DataServicesFactory.GetFamilyDataservice().SearchPersonInCnds(ToCndsPerson())
        End Function

        ''' <summary>The registry person of that CNDS ID (none found is still a success, with no person).</summary>
        Public Shared Function LookupPersonByCndsId(CndsID As String) As CreateCndsPersonResponse
            Return DataServicesFactory.GetFamilyDataservice().LookupPersonByCndsId(CndsID)
        End Function

        ''' <summary>Merges the registry person of FromParticipantID into the one of ToParticipantID, for the individual.</summary>
        Public Shared Function MergePersonInCnds(FromParticipantID As String, ToParticipantID As String, IndividualID As Integer) As MergeCndsPersonResponse
            Return DataServicesFactory.GetFamilyDataservice().MergePersonInCnds(FromParticipantID, ToParticipantID, IndividualID)
        End Function

        ''' <summary>The health information system's data of the individual; Nothing when the system can't be reached.</summary>
        Public Function GetHisData() As His.HisDataResponse
            Return DataServicesFactory.GetFamilyDataservice().GetHisData(ID)
        End Function

        ''' <summary>Moves the individual from its family into the other family of the state; False when either is not kept.</summary>
        Public Function TransferToFamily(ToFamilyID As Integer) As Boolean
            Dim moved = DataServicesFactory.GetFamilyDataservice().TransferIndividualToFamily(ID, ToFamilyID)
            If moved Then FamilyID = ToFamilyID
            Return moved
        End Function

        ''' <summary>Moves the individual out of its family into a new family at the same clinic; returns the new family's ID (0 when the individual is not kept).</summary>
        Public Function TransferToNewFamily() As Integer
            Dim newFamilyID = DataServicesFactory.GetFamilyDataservice().TransferIndividualToNewFamily(ID)
            If newFamilyID > 0 Then FamilyID = newFamilyID
            Return newFamilyID
        End Function

        ''' <summary>Reads the individual's application again as stored.</summary>
        Public Sub ReloadApplication()
            Application = DataServicesFactory.GetCertificationDataService().GetApplicationByIndividualID(ID)
            If Application IsNot Nothing Then Application.Individual = Me
        End Sub

        ''' <summary>Every certification of the individual, past and current, as stored.</summary>
        Public Function GetAllPreviousCertificationsForIndividual() As List(Of Certification)
            Return If(DataServicesFactory.GetCertificationDataService().GetCertificationsByIndividualID(ID), New List(Of Certification))
        End Function

        ''' <summary>The banner details of the individual (status, certification, links) as stored.</summary>
        Public Function GetIndividualHeaderDetails() As IndividualHeaderDetails
            Return New IndividualHeaderDetails(ID, FamilyID)
        End Function

        ''' <summary>Records the individual's death on that date and stores the individual (Category: the WIC category the individual was in).</summary>
        Public Sub UpdateIndividualDeceasedDate(Deceased As Date, Category As Object)
            DeceasedDate = Deceased
            ID = DataServicesFactory.GetFamilyDataservice().SaveIndividual(Me)
        End Sub

        ''' <summary>The registry person of the individual's CNDS ID (its participant ID).</summary>
        Public Function LookupPersonInCnds() As CreateCndsPersonResponse
            Return LookupPersonByCndsId(ParticipantID)
        End Function

        ''' <summary>Sends the individual's name, birth date and other values to its registry person; the answer holds the person as the registry now keeps it.</summary>
        Public Function UpdatePersonInCnds() As CreateCndsPersonResponse
            Return DataServicesFactory.GetFamilyDataservice().UpdatePersonInCnds(ToCndsPerson())
        End Function

        ''' <summary>The family's issuance date in that month: the issuance day, or the month's last day when the month is shorter.</summary>
        Public Shared Function GetIssuanceDateInMonth(FamilyIssuanceDay As Integer, Month As Date) As Date
            Dim day = Math.Max(1, Math.Min(FamilyIssuanceDay, Date.DaysInMonth(Month.Year, Month.Month)))
            Return New Date(Month.Year, Month.Month, day)
        End Function

        ''' <summary>
        ''' The individual's food issuance status for this month and the next two: each month's
        ''' issuance date (the family's issuance day) with "Eligible" when it falls within the
        ''' certification (start to end; no end is open), else "Not certified".
        ''' </summary>
        Public Shared Function GetIndividualsFutureIssuanceStatus(IndividualID As Integer, FamilyIssuanceDay As Integer, CertificationStartDate As Date, CertificationEndDate As Date?) As List(Of IndividualFutureIssuanceStatus)
            Dim result As New List(Of IndividualFutureIssuanceStatus)
            Dim firstOfMonth = New Date(TormevoDate.Today.Year, TormevoDate.Today.Month, 1)
            For i = 0 To 2
                Dim issuanceDate = GetIssuanceDateInMonth(FamilyIssuanceDay, firstOfMonth.AddMonths(i))
                Dim certified = issuanceDate >= CertificationStartDate.Date AndAlso (Not CertificationEndDate.HasValue OrElse issuanceDate <= CertificationEndDate.Value.Date)
                result.Add(New IndividualFutureIssuanceStatus With {.MonthDescription = issuanceDate.ToString("MMMM yyyy"), .StatusDescription = If(certified, "Eligible", "Not certified")})
            Next
            Return result
        End Function

        ''' <summary>
        ''' The next day food is issued to the individual: the family's issuance day from today on,
        ''' within the active certification; Nothing without an issuance day, a certification, or such
        ''' a day before the certification ends.
        ''' </summary>
        Public Function GetNextFoodIssuanceDate() As Date?
            If Family Is Nothing OrElse Family.IssuanceDay Is Nothing OrElse ActiveCertification Is Nothing Then Return Nothing
            Dim issuanceDay As Integer
            If Not Integer.TryParse(Family.IssuanceDay.ToString(), issuanceDay) OrElse issuanceDay < 1 Then Return Nothing
            Dim today = TormevoDate.Today.Date
            Dim candidate = GetIssuanceDateInMonth(issuanceDay, today)
            If candidate < today Then candidate = GetIssuanceDateInMonth(issuanceDay, today.AddMonths(1))
            If candidate < ActiveCertification.StartDate.Date Then candidate = GetIssuanceDateInMonth(issuanceDay, ActiveCertification.StartDate)
            If candidate < ActiveCertification.StartDate.Date Then candidate = GetIssuanceDateInMonth(issuanceDay, ActiveCertification.StartDate.AddMonths(1))
            If candidate > ActiveCertification.EndDate.Date Then Return Nothing
            Return candidate
        End Function


        ''' <summary>True while a case sanction the individual is named in disqualifies the individual from WIC.</summary>
        Public Property IsSanctionDisqualified As Boolean
    End Class
End Namespace
