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
        Public Property IndividualRaces As List(Of IndividualRace)
        Public Property WicStatus As WicStatus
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


        ''' <summary>True while a case sanction the individual is named in disqualifies the individual from WIC.</summary>
        Public Property IsSanctionDisqualified As Boolean
    End Class
End Namespace
