Namespace Tormevo.Model

    ''' <summary>
    ''' Family record, as the view models read it.
    ''' </summary>
    Public Class Family
        Inherits ModelBase

        Public Property AllIndividuals As List(Of Individual)
        Public Property CareTaker As Object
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
        Public Property IssuanceDay As Object
        Public Property IssuanceFrequency As Lookup.IssuanceFrequency
        Public Property IssuanceFrequencyID As Integer?
        Public Property LanguageRead As Lookup.LanguageRead
        Public Property LanguageSpoken As Lookup.LanguageSpoken
        Public Property LivingIndividuals As List(Of Individual)
        Public Property MailingAddress As Address
        Public Property MigrantStatus As Lookup.MigrantStatus
        Public Property ParentGuardian1 As Object
        Public Property ParentGuardian1ID As Integer
        Public Property ParentGuardian2 As Object
        Public Property PhysicalAddress As Address
        Public Property PreferredMethodOfContact As Lookup.PreferredMethodOfContact
        Public Property PreferredMethodOfContactID As Integer?
        Public Property PrimaryTelephone As Object
        Public Property Proxy1 As Object
        Public Property Proxy2 As Object
        Public Property ResidenceProof As Lookup.ResidenceProof
        Public Property Telephones As List(Of Phone)
        Public Property VoterRegistration As Lookup.VoterRegistration
        Public Property WicId As Integer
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

        Public Sub UpdateIssuanceFrequency()
            Save()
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

        Private Function Save() As Integer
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
