Namespace Tormevo.Model
    ''' <summary>
    ''' Pregnancy record, as the view models read it.
    ''' </summary>
    Public Class Pregnancy
        Inherits ModelBase

        Public Property Woman As Woman
        Public Property LatestEDD As Date?
        Public Property DeliveryDate As Date?
        Public Property WomanMedicalHealthConditions As List(Of WomanMedicalHealthCondition)
        Public Property WomanPregnancyInducedHealthConditions As List(Of WomanPregnancyInducedHealthCondition)
        Public Property CigaretteLastTrimester As Integer?
        Public Property CigarettePostpartum As Integer?
        Public Property CigarettePrePregnancy As Integer?
        Public Property DrinksLastTrimester As Integer?
        Public Property DrinksPrePregnancy As Integer?
        Public Property PrePregnancyWeight As Weight
        Public Property AgeAtConception As Age
        Public Property Gravida As Integer?
        Public Property Para As Integer?
        Public Property FirstPrenatalHealthcareVisit As Date?
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property PrePregnancyBMI As Decimal?
        Public Property PregnancyOutcomes As List(Of PregnancyOutcome)
        Public Property PregnancyLaborMedications As List(Of PregnancyLaborMedication)
        Public Property LMP As String
        Public Property MedicalHomeID As Integer?
        Public Property OnlineApplicantStatus As Lookup.OnlineApplicantStatus
        Public Property OnlineApplicantStatusID As Integer?
        Public Property CurrentWeeksInGestation As Integer
        Public Property WeightAtDelivery As Weight

        ''' <summary>Cigarettes a day, kept by the top of its band: 0, 1-10, 11-20, 21+.</summary>
        Public Shared ReadOnly Property AvailableSmokingAmounts As IList(Of DictionaryEntry) = AmountBands()

        ''' <summary>Drinks, kept by the top of its band like the cigarettes: 0, 1-10, 11-20, 21+.</summary>
        Public Shared ReadOnly Property AvailableDrinkingAmounts As IList(Of DictionaryEntry) = AmountBands()

        Private Shared Function AmountBands() As IList(Of DictionaryEntry)
            Return New List(Of DictionaryEntry) From {New DictionaryEntry(0, "0"), New DictionaryEntry(10, "1-10"), New DictionaryEntry(20, "11-20"), New DictionaryEntry(21, "21+")}.AsReadOnly()
        End Function

        ''' <summary>Copies every value of this pregnancy onto Target (the working copy a page edits).</summary>
        Public Sub CopyValues(Target As Pregnancy)
            For Each [property] In GetType(Pregnancy).GetProperties().Where(Function(_P) _P.CanRead AndAlso _P.CanWrite)
                [property].SetValue(Target, [property].GetValue(Me))
            Next
        End Sub
        ''' <summary>The woman of the pregnancy (her individual ID).</summary>
        Public Property IndividualID As Integer

        ''' <summary>Stores the woman's weight at delivery (in grams) on the pregnancy of that ID, and on this one.</summary>
        Public Sub UpdatePregnancyWeightAtDelivery(PregnancyID As Integer, WeightInGrams As Decimal)
            WeightAtDelivery = New Weight(MeasurementType.Metric, 0D, WeightInGrams)
            DataServicesFactory.GetCertificationDataService().UpdatePregnancyWeightAtDelivery(PregnancyID, WeightInGrams)
        End Sub

        ''' <summary>The height of the woman's latest measurement that has one; Nothing when she was never measured.</summary>
        Public Function GetWomanLatestHeight() As Length
            Dim womanID As Integer = If(Woman IsNot Nothing, Woman.ID, IndividualID)
            Dim contacts = If(DataServicesFactory.GetCertificationDataService().GetWomanAnthropometricContacts(womanID), New List(Of WomanAnthropometricContact))
            Return contacts.Where(Function(c) c.Height IsNot Nothing AndAlso c.Height.IsValid).OrderByDescending(Function(c) c.MeasurementDate).Select(Function(c) c.Height).FirstOrDefault()
        End Function

        ''' <summary>
        ''' The woman's height and weight contacts of this pregnancy (measured on or after the LMP),
        ''' latest first, as the growth chart shows them: her age, the completed weeks of gestation and
        ''' the weight gained since the pre-pregnancy weight (a height or weight not measured, the
        ''' pre-pregnancy one too, as an empty one).
        ''' </summary>
        Public Function GetAnthropometricContactHistory() As List(Of WomanAnthropometricContactHistoryItem)
            Dim lmpDate As Date = CDate(LMP)
            If PrePregnancyWeight Is Nothing Then PrePregnancyWeight = New Weight()
            Dim history = Woman.GetAnthropometricContactHistoryForWoman().Where(Function(h) h.MeasurementDate >= lmpDate).ToList()
            For Each historyItem In history
                Dim contact = historyItem.Contact
                If contact.Height Is Nothing Then contact.Height = New Length()
                If contact.Weight Is Nothing Then contact.Weight = New Weight()
                Dim age As New Age(Woman.DateOfBirth, contact.MeasurementDate)
                contact.AgeAtMeasurementDisplay = age.AgeInYears & " Years and " & (age.AgeInMonths - age.AgeInYears * 12) & " Months"
                contact.CurrentWeeksGestation = Math.Floor((contact.MeasurementDate - lmpDate).TotalDays / 7)
                Dim gain As Decimal = contact.Weight.TotalWeightInGrams - PrePregnancyWeight.TotalWeightInGrams
                contact.TotalWeightGain = New Weight(MeasurementType.Metric, 0D, Math.Abs(gain))
                contact.IsTotalWeightGainNegative = gain < 0
            Next
            Return history
        End Function

    End Class
End Namespace
