Namespace Tormevo.Model

    ''' <summary>
    ''' Family record, as the view models read it.
    ''' </summary>
    Public Class Family
        Inherits ModelBase

        Public Property AllIndividuals As List(Of Individual)
        Public Property CareTaker As ParentGuardianCareTaker
        Public Property Clinic As Clinic
        Public Property ClinicID As Integer
        Public Property DeceasedIndividuals As List(Of Individual)
        Public Property EmailAddress As String
        Public Property FamilyAssessmentContact As FamilyAssessmentContact
        Public Property FamilyProxy1 As Object
        Public Property FamilyProxy2 As Object
        Public Property HomelessStatus As Lookup.HomelessStatus
        Public Property IncomeContact As IncomeContact
        Public Property IsConfidentiality As Boolean
        Public Property IsFoster As Boolean
        Public Property IsInterpreterNeeded As Boolean
        Public Property IsMailingAddressDifferent As Boolean
        Public Property IsSignLanguageInterpreterNeeded As Boolean
        Public Property IssuanceDay As Integer?
        Public Property IssuanceFrequency As Lookup.IssuanceFrequency
        Public Property IssuanceFrequencyID As Integer?
        Public Property LanguageRead As Lookup.LanguageRead
        Public Property LanguageSpoken As Lookup.LanguageSpoken
        Public Property LivingIndividuals As List(Of Individual)
        Public Property MailingAddress As Address
        Public Property MigrantStatus As Lookup.MigrantStatus
        Public Property ParentGuardian1 As ParentGuardianCareTaker
        Public Property ParentGuardian1ID As Integer
        Public Property ParentGuardian2 As ParentGuardianCareTaker
        Public Property PhysicalAddress As Address
        Public Property PreferredMethodOfContact As Lookup.PreferredMethodOfContact
        Public Property PreferredMethodOfContactID As Integer?
        Public Property PrimaryTelephone As Object
        Public Property Proxy1 As Proxy
        Public Property Proxy2 As Proxy
        Public Property ResidenceProof As Lookup.ResidenceProof
        Public Property Telephones As List(Of Phone)
        Public Property VoterRegistration As Lookup.VoterRegistration
        Public Property WicId As String
        Public Property ctMilitaryStatusID As Integer?
        Public Property lkLanguageSpokenID As Integer
        Public Property lkMigrantStatusID As Integer?

        Public Property lkResidenceProofID As Integer?
        Public Property lkVoterRegistrationID As Integer?
        Public Property IncomeContactID As Integer?
        ''' <summary>Whether the dual-participation item is added to the left navigation when this family opens.</summary>
        Public Property AddDualParticipationToLeftNav As Boolean

        Public Shared Function GetFamily(FamilyID As Integer) As Family
            Return DataServicesFactory.GetFamilyDataservice().GetFamily(FamilyID)
        End Function

        Public Shared Function GetIndividual(IndividualID As Integer) As Individual
            Return DataServicesFactory.GetFamilyDataservice().GetIndividual(IndividualID)
        End Function

        Public Shared Function GetIndividuals(FamilyID As Integer) As List(Of Individual)
            Return DataServicesFactory.GetFamilyDataservice().GetIndividuals(FamilyID)
        End Function

        ''' <summary>The individual of that participant ID; Nothing when there is none.</summary>
        Public Shared Function GetIndividualByParticipantID(ParticipantID As String) As Individual
            Dim id As Integer? = DataServicesFactory.GetFamilyDataservice().GetIndividualIDByParticipantID(ParticipantID)
            Return If(id.HasValue, GetIndividual(id.Value), Nothing)
        End Function

        Public Shared Function GetIndividualParticipantIDByID(IndividualID As Integer) As String
            Dim found As Individual = GetIndividual(IndividualID)
            Return If(found Is Nothing, Nothing, found.ParticipantID)
        End Function

        Public Shared Function GetFamilyByIndividualId(IndividualID As Integer) As Family
            Dim found As Individual = GetIndividual(IndividualID)
            Return If(found Is Nothing, Nothing, GetFamily(found.FamilyID))
        End Function

        ''' <summary>The family's WIC ID as text; Nothing when there is no such family.</summary>
        Public Shared Function GetWicID(FamilyID As Integer) As String
            Dim found As Family = GetFamily(FamilyID)
            Return If(found Is Nothing, Nothing, found.WicId.ToString())
        End Function

        Public Shared Function GetParentGuardian1FullName(FamilyID As Integer) As String
            Dim found As Family = GetFamily(FamilyID)
            If found Is Nothing OrElse found.ParentGuardian1 Is Nothing Then Return Nothing
            Return Individual.FormatName(found.ParentGuardian1.FirstName, found.ParentGuardian1.MiddleName, found.ParentGuardian1.LastName)
        End Function

        Public Shared Function GetParticipantComments(FamilyID As Integer, IndividualID As Integer, IsFosterChild As Boolean, IsChild As Boolean, CommentType As ParticipantCommentType) As Dictionary(Of ParticipantCommentType, List(Of CommentThread))
            Return DataServicesFactory.GetFamilyDataservice().GetParticipantComments(FamilyID, IndividualID, IsFosterChild, IsChild, CommentType)
        End Function

        Public Shared Function GetParentGuardianCareTaker(ParentGuardianCareTakerID As Integer) As ParentGuardianCareTaker
            Return DataServicesFactory.GetFamilyDataservice().GetParentGuardianCareTaker(ParentGuardianCareTakerID)
        End Function

        Public Shared Function GetProxy(ProxyID As Integer) As Proxy
            Return DataServicesFactory.GetFamilyDataservice().GetProxy(ProxyID)
        End Function

        Public Function GetScheduledAppointmentsForIndividuals() As List(Of Appointment)
            Return DataServicesFactory.GetFamilyDataservice().GetScheduledAppointmentsForFamily(ID)
        End Function

        Public Function GetCurrentPhysicalAddress() As Address
            Return PhysicalAddress
        End Function

        Public Sub AddTelephoneObject(Telephone As Phone)
            If Telephones Is Nothing Then Telephones = New List(Of Phone)
            Telephones.Add(Telephone)
        End Sub

        Public Sub RemoveTelephoneObject(Telephone As Phone)
            If Telephones IsNot Nothing Then Telephones.Remove(Telephone)
        End Sub

        ''' <summary>
        ''' The member to open with the family: the first living individual, or with
        ''' IncludeDeceased and none living, the first of all.
        ''' </summary>
        Public Function SetSelectedIndividual(IncludeDeceased As Boolean) As Individual
            Dim living = If(LivingIndividuals, New List(Of Individual))
            If living.Count > 0 Then Return living(0)
            If IncludeDeceased AndAlso AllIndividuals IsNot Nothing Then Return AllIndividuals.FirstOrDefault()
            Return Nothing
        End Function

        ''' <summary>Saves the family's issuance frequency ID; the family then carries that frequency, and the cached family is read again with it.</summary>
        Public Sub UpdateIssuanceFrequency()
            Save()
            IssuanceFrequency = Configuration.Current.IssuanceFrequency.FirstOrDefault(Function(f) f.ID = IssuanceFrequencyID)
            Cache.Remove(Me)
        End Sub

        ''' <summary>Saves the family's issuance day (IsOffline: working on the offline server). True once saved.</summary>
        Public Function UpdateFamilyIssuanceDay(IsOffline As Boolean) As Boolean
            Return Save() > 0
        End Function

        Public Sub UpdateParentGuardian1()
            Save()
        End Sub

        Public Sub UpdateFamilyDetailsOnSaveNewParticipants()
            Save()
        End Sub

        ''' <summary>
        ''' Saves the family, then each of the individuals given as one of its members (a new one takes the ID
        ''' it was stored under); the family then lists them with its other members. True once all are saved.
        ''' </summary>
        Public Function SaveFamilyAndIndividuals(Individuals As List(Of Individual)) As Boolean
            If Save() <= 0 Then Return False
            For Each member In Individuals
                member.FamilyID = ID
                member.ID = DataServicesFactory.GetFamilyDataservice().SaveIndividual(member)
                If member.ID <= 0 Then Return False
            Next
            If Individuals.Count > 0 Then
                AllIndividuals = If(AllIndividuals, New List(Of Individual)).Where(Function(_I) Not Individuals.Any(Function(_N) _N.ID = _I.ID)).Concat(Individuals).ToList()
                LivingIndividuals = If(LivingIndividuals, New List(Of Individual)).Where(Function(_I) Not Individuals.Any(Function(_N) _N.ID = _I.ID)).
                    Concat(Individuals.Where(Function(_I) Not _I.DeceasedDate.HasValue)).ToList()
            End If
            Return True
        End Function

        ''' <summary>Stores the family; its parent/guardian 1 keeps the ID of the identity document it carries.</summary>
        Private Function Save() As Integer
            If ParentGuardian1 IsNot Nothing Then ParentGuardian1.IdentityDocumentID = EnsureModelID(ParentGuardian1.IdentityDocument)
            ID = DataServicesFactory.GetFamilyDataservice().SaveFamily(Me)
            Return ID
        End Function

        ''' <summary>
        ''' The WIC staff users (AppUserTypeID 2) whose user name, first name and last name start
        ''' with those given (in any case; an empty one matches all).
        ''' </summary>
        Public Shared Function LookupWICStaff(UserName As String, FirstName As String, LastName As String) As List(Of AppUser)
            Dim filter As New AppUserSearchFilter With {.FirstName = FirstName, .LastName = LastName, .SelectedAppUserTypeID = 2}
            Return DataServicesFactory.GetSecurityDataservice().GetUsersByCriteria(filter).
                Where(Function(_U) String.IsNullOrEmpty(UserName) OrElse If(_U.UserName, "").StartsWith(UserName, StringComparison.OrdinalIgnoreCase)).ToList()
        End Function

        ''' <summary>The last day the family's food instruments can be used (the latest last-use date of any); Nothing when it has none.</summary>
        Public Function GetFoodLastUseDateForFamily() As Date?
            Return DataServicesFactory.GetFoodDataService().GetFoodLastUseDateForFamily(ID)
        End Function

        ''' <summary>
        ''' The nutrition education classes scheduled from today on that members of the family
        ''' attend.
        ''' </summary>
        Public Function GetScheduledNutritionEducationClassForIndividuals() As List(Of NutritionEducationClass)
            Return DataServicesFactory.GetFamilyDataservice().GetScheduledNutritionEducationClassesForFamily(ID)
        End Function

        ''' <summary>
        ''' The next appointment each living member may be given, as (individual ID, first possible
        ''' date, last possible date, appointment type ID): a member without a scheduled appointment
        ''' gets one of the type of their last kept appointment, within the system configuration's
        ''' next possible appointment offsets (days) from that appointment. FromDate (today when
        ''' Nothing) is the day scheduled appointments are counted from.
        ''' </summary>
        Public Function GetNextPossibleAppointmentsForIndividuals(FromDate As Date?) As List(Of Tuple(Of Integer, Date, Date, Integer))
            Return DataServicesFactory.GetFamilyDataservice().GetNextPossibleAppointmentsForFamily(ID, If(FromDate, Date.Today))
        End Function

        ''' <summary>
        ''' A family's appointment or class may be cancelled while someone of the family is alive
        ''' to attend it (the command parameter is not used).
        ''' </summary>
        Public Function AllowCancelAppointment(Param As Object) As Boolean
            Dim members As IEnumerable(Of Individual) = If(AllIndividuals, New List(Of Individual))
            Return members.Any(Function(i) Not i.DeceasedDate.HasValue)
        End Function

        ''' <summary>The adjunct program details of every member, from the family's income contact as stored (or as held, when not stored).</summary>
        Public Function GetAdjunctDetailsForAllIndividualsInFamily() As List(Of AdjunctDetail)
            Dim contact As IncomeContact = IncomeContact
            If IncomeContactID.HasValue Then
                Dim stored As IncomeContact = DataServicesFactory.GetFamilyDataservice().GetIncomeContact(IncomeContactID.Value)
                If stored IsNot Nothing Then contact = stored
            End If
            If contact Is Nothing OrElse contact.AdjunctDetails Is Nothing Then Return New List(Of AdjunctDetail)
            Return contact.AdjunctDetails.ToList()
        End Function


        ''' <summary>Creates or updates the EBT benefit account of each request (as the food service's CreateOrUpdateEBA does one at a time).</summary>
        Public Shared Sub CreateOrUpdateEBA(Requests As List(Of EBTUpdateEBARequest))
            For Each request In Requests
                DataServicesFactory.GetFoodDataService().CreateOrUpdateEBA(request)
            Next
        End Sub

        ''' <summary>Opens or updates the EBT account (EBA) the request names; answers the EBT host's response.</summary>
        Public Shared Function CreateOrUpdateEBA(Request As EBTUpdateEBARequest) As EBTResponseMessage
            Return DataServicesFactory.GetFoodDataService().CreateOrUpdateEBA(Request)
        End Function

        ''' <summary>
        ''' Sends each individual's demographic data to Phalcon, one message per individual: lines of
        ''' Name=Value (participant ID, Phalcon ID and CHR number from the maps by participant ID when
        ''' given, name, date of birth, clinic and the sending user). Returns the error texts of the
        ''' messages Phalcon did not keep (empty when all were kept).
        ''' </summary>
        Public Shared Function SendIndividualDataToPhalcon(UserName As String, Individuals As List(Of Individual), ClinicID As Integer, MapOfPhalconIdsByParticipantIds As Dictionary(Of String, String), MapOfCHRNumbersByParticipantId As Dictionary(Of String, String)) As List(Of String)
            Dim errors As New List(Of String)
            For Each person In Individuals
                Dim phalconID As String = Nothing
                Dim chrNumber As String = Nothing
                If MapOfPhalconIdsByParticipantIds IsNot Nothing AndAlso person.ParticipantID IsNot Nothing Then MapOfPhalconIdsByParticipantIds.TryGetValue(person.ParticipantID, phalconID)
                If MapOfCHRNumbersByParticipantId IsNot Nothing AndAlso person.ParticipantID IsNot Nothing Then MapOfCHRNumbersByParticipantId.TryGetValue(person.ParticipantID, chrNumber)
                Dim message = String.Join(Environment.NewLine, {
                    "ParticipantID=" & person.ParticipantID, "PhalconID=" & phalconID, "CHRNumber=" & chrNumber,
                    "FirstName=" & person.FirstName, "MiddleName=" & person.MiddleName, "LastName=" & person.LastName,
                    "DateOfBirth=" & If(person.DateOfBirth = Date.MinValue, String.Empty, person.DateOfBirth.ToString("yyyy-MM-dd")),
                    "ClinicID=" & ClinicID.ToString(), "UserName=" & UserName})
                Dim result = DataServicesFactory.GetCommonDataservice().CallSavePhalconData(message)
                If Not String.IsNullOrEmpty(result) Then errors.Add(result)
            Next
            Return errors
        End Function


        ''' <summary>
        ''' What the family's redeemed food instruments cost (the sum of their paid amounts). The
        ''' individuals are the family members the costs are for; their food instruments are the
        ''' family's.
        ''' </summary>
        Public Shared Function GetRedeemedFoodCostsByFamily(FamilyID As Integer, IndividualIDs As List(Of Integer)) As Decimal
            Return DataServicesFactory.GetFamilyDataservice().GetRedeemedFoodCostsByFamily(FamilyID, IndividualIDs)
        End Function
    End Class

End Namespace
