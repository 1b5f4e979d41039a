Namespace Tormevo.Model
    ''' <summary>
    ''' Pregnancy record, as the view models read it.
    ''' </summary>
    Public Class Pregnancy
        Inherits ModelBase

        Public Property Woman As Woman
        Public Property LatestEDD As String
        Public Property DeliveryDate As Date?
        Public Property WomanMedicalHealthConditions As List(Of WomanMedicalHealthCondition)
        Public Property WomanPregnancyInducedHealthConditions As List(Of WomanPregnancyInducedHealthCondition)
        Public Property CigaretteLastTrimester As String
        Public Property CigarettePostpartum As String
        Public Property CigarettePrePregnancy As String
        Public Property DrinksLastTrimester As String
        Public Property DrinksPrePregnancy As String
        Public Property PrePregnancyWeight As Weight
        Public Property AgeAtConception As String
        Public Property Gravida As Integer?
        Public Property Para As Integer?
        Public Property FirstPrenatalHealthcareVisit As String
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property PrePregnancyBMI As Decimal?
        Public Property PregnancyOutcomes As List(Of PregnancyOutcome)
        Public Property PregnancyLaborMedications As String
        Public Property LMP As String
        Public Property MedicalHomeID As Integer?
        Public Property OnlineApplicantStatus As Lookup.OnlineApplicantStatus
        Public Property OnlineApplicantStatusID As Integer?
        Public Property CurrentWeeksInGestation As Integer
        Public Property WeightAtDelivery As Weight
    End Class
End Namespace
