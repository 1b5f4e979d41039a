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
        Public Property IncomeContact As String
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

    End Class

End Namespace
