Namespace Tormevo.Model
    ''' <summary>
    ''' Woman record, as the view models read it.
    ''' </summary>
    Public Class Woman
        Inherits ModelBase

        Public Property Application As Application
        Public Property WicCategory As Lookup.WICCategory
        Public Property ParticipantID As String
        Public Property DateOfBirth As Date
        Public Property Family As Family
        Public Property IndividualRaces As String
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property FullName As String
        Public Property Suffix As String
        Public Property SSN As String
        Public Property AliasName As String
        Public Property MaidenName As String
        Public Property Education As String
        Public Property MaritalStatus As Lookup.MaritalStatus
        Public Property IsRaceObserved As Boolean?
        Public Property CommentThreadID As Integer?
        Public Property EthnicityID As Integer?
        Public Property Ethnicity As Lookup.Ethnicity
        Public Property PhysicalPresenceExReason As String
        Public Property SpecialNeed As Lookup.SpecialNeed
        Public Property EducationID As Integer?
        Public Property EmploymentStatus As Lookup.EmploymentStatus
        Public Property MaritalStatusID As Integer?
        Public Property IsImmunizationConsent As Boolean
        Public Property IsPhysicalPresence As Boolean
        Public Property IsIncarceratedStatus As Boolean
        Public Property WicCategoryData As String
        Public Property FamilyID As Integer
    End Class
End Namespace
