Namespace Tormevo.Model

    ''' <summary>
    ''' Child record, as the view models read it.
    ''' </summary>
    Public Class Child
        Inherits Individual

        Public Property Gender As Gender
        Public Property GenderValue As String
        ''' <summary>Whether the child's age puts it in a WIC category (infant or child): younger than five, as children are served up to their fifth birthday.</summary>
        Public ReadOnly Property IsCategorilyEligible As Boolean
            Get
                Return TormevoDate.Today.Date < DateOfBirth.AddYears(5)
            End Get
        End Property
        Public Property PregnancyOutcome As PregnancyOutcome
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property WicCategory As WicCategory
        Public Property CanBeAutoDYADLinked As Boolean

        ''' <summary>The first name followed by the middle initial, e.g. "Ann M".</summary>
        Public ReadOnly Property FirstNameMiddleInitial As String
            Get
                If String.IsNullOrEmpty(MiddleName) Then Return FirstName
                Return FirstName & " " & MiddleName.Substring(0, 1)
            End Get
        End Property

        ''' <summary>Makes the child the outcome of that pregnancy (saved with the family).</summary>
        Public Sub LinkPregnancyOutcome(Outcome As PregnancyOutcome)
            Outcome.Child = Me
            Outcome.ChildID = ID
            PregnancyOutcome = Outcome
        End Sub

        Public Sub UnlinkPregnancyOutcome(Outcome As PregnancyOutcome)
            If Outcome.ChildID = ID Then
                Outcome.Child = Nothing
                Outcome.ChildID = Nothing
            End If
            If PregnancyOutcome Is Outcome Then PregnancyOutcome = Nothing
        End Sub

        ''' <summary>The child of that individual ID; Nothing when it is no child.</summary>
        Public Shared Function LoadChild(IndividualID As Integer) As Child
            Return TryCast(Family.GetIndividual(IndividualID), Child)
        End Function

        ''' <summary>
        ''' The child's stored height and weight contacts, oldest measurement first (a height or weight
        ''' not measured as an empty one), each with the contact before it, the weight gained since that
        ''' one and since the first, and the gain expected since that one (ExpectedWeightGain).
        ''' </summary>
        Public Function GetAnthropometricContactHistory() As List(Of ChildAnthropometricContactHistoryItem)
            Dim contacts = If(DataServicesFactory.GetCertificationDataService().GetChildAnthropometricContacts(ID), New List(Of ChildAnthropometricContact)) _
                .OrderBy(Function(c) c.MeasurementDate).ThenBy(Function(c) c.ID).ToList()
            Dim result As New List(Of ChildAnthropometricContactHistoryItem)
            For i As Integer = 0 To contacts.Count - 1
                contacts(i).MeasuredChild = Me
                If contacts(i).Height Is Nothing Then contacts(i).Height = New Length()
                If contacts(i).Weight Is Nothing Then contacts(i).Weight = New Weight()
                Dim item As New ChildAnthropometricContactHistoryItem(contacts(i))
                item.ID = contacts(i).ID
                item.ExpectedWeightGain = If(i > 0, ExpectedWeightGain(contacts(i - 1), contacts(i)), New Weight())
                If i > 0 Then
                    item.PreviousChildAnthropometricContact = contacts(i - 1)
                    item.IncrementalWeightGain = New Weight(MeasurementType.Metric, 0D, Math.Abs(contacts(i).WeightInGrams - contacts(i - 1).WeightInGrams))
                    item.IsIncrementalWeightGainNegative = contacts(i).WeightInGrams < contacts(i - 1).WeightInGrams
                End If
                item.ActualWeightGain = New Weight(MeasurementType.Metric, 0D, Math.Abs(contacts(i).WeightInGrams - contacts(0).WeightInGrams))
                result.Add(item)
            Next
            Return result
        End Function

        ''' <summary>
        ''' The weight gain from the previous contact that keeps the child on the weight-for-age
        ''' percentile he had there (none when a weight or the reference is missing, or for a loss).
        ''' </summary>
        Private Function ExpectedWeightGain(Previous As ChildAnthropometricContact, Current As ChildAnthropometricContact) As Weight
            Dim before = GrowthChartStatistics.Current.Nearest(GrowthIndicator.WeightForAge, Gender, Previous.AgeAtMeasurementInMonths)
            Dim after = GrowthChartStatistics.Current.Nearest(GrowthIndicator.WeightForAge, Gender, Current.AgeAtMeasurementInMonths)
            Dim grams As Double = 0
            If before IsNot Nothing AndAlso after IsNot Nothing AndAlso Previous.WeightInGrams > 0 Then
                Dim previousKilograms As Double = Convert.ToDouble(Previous.WeightInGrams) / 1000
                grams = (after.ValueAt(before.StandardScore(previousKilograms)) - previousKilograms) * 1000
            End If
            If Double.IsNaN(grams) OrElse grams < 0 Then grams = 0
            Return New Weight(MeasurementType.Metric, 0D, Convert.ToDecimal(Math.Round(grams)))
        End Function

    End Class

End Namespace
