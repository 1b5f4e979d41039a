Namespace Tormevo.Model
    ''' <summary>
    ''' Woman record, as the view models read it.
    ''' </summary>
    Public Class Woman
        Inherits Individual

        Public Property WicCategory As WicCategory
        Public Property AliasName As String
        Public Property MaidenName As String
        Public Property Education As Lookup.EducationLevel
        Public Property MaritalStatus As Lookup.MaritalStatus
        Public Property IsRaceObserved As Boolean?
        Public Property CommentThreadID As Integer?
        Public Property EthnicityID As Integer?
        Public Property PhysicalPresenceExReason As String
        Public Property EducationID As Integer?
        Public Property EmploymentStatus As Lookup.EmploymentStatus
        Public Property MaritalStatusID As Integer?
        Public Property IsImmunizationConsent As Boolean
        Public Property IsIncarceratedStatus As Boolean
        Public Property WicCategoryData As String
        Public Property EmploymentStatusID As Integer?
        Public Property Pregnancies As List(Of Pregnancy)

        ''' <summary>The woman of that individual ID; Nothing when it is no woman.</summary>
        Public Shared Function LoadWoman(IndividualID As Integer) As Woman
            Return TryCast(Family.GetIndividual(IndividualID), Woman)
        End Function

        ''' <summary>The woman's pregnancies as stored; an empty list when she has none or is not found.</summary>
        Public Shared Function GetAllPregnancies(IndividualID As Integer) As List(Of Pregnancy)
            Return If(LoadWoman(IndividualID)?.Pregnancies, New List(Of Pregnancy))
        End Function

        ''' <summary>All her pregnancies, past and current, as stored.</summary>
        Public Function GetPregnancyHistory() As List(Of Pregnancy)
            Return GetAllPregnancies(ID)
        End Function
    End Class
End Namespace
