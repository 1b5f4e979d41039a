Namespace Tormevo.Model
    ''' <summary>
    ''' Individual record, as the view models read it.
    ''' </summary>
    Public Class Individual
        Inherits ModelBase

        Public Property Family As Family
        Public Property Application As Application
        Public Property FullName As String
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
        Public Property IndividualRaces As String
        Public Property WicStatus As String
        Public Property SSN As String
        Public Property DietaryAgeCategory As String
        Public Property SpecialNeed As Lookup.SpecialNeed
        Public Property IsHighRisk As Boolean
        Public Property IsPhysicalPresence As Boolean
        Public Property MedicaidNumber As String
        Public Property Suffix As String
        Public Property Ethnicity As Lookup.Ethnicity
        Public Property PhysicalPresencelkExceptionReasonID As Integer?
        Public Property IsIndividualNeedsNutritionEducationIndividualAppointment As Appointment
        Public Property FosterCareEntryDate As Date
        Public Property ProofOfFosterCare As Lookup.ProofOfFosterCare
        Public Property ActiveCertificationDetails As String
    End Class
End Namespace
