Imports Tormevo.Model

Partial Public Class GrowthChartVM

    ''' <summary>The growth reference the charts draw their percentile curves from.</summary>
    Public ReadOnly Property Statistics As GrowthChartStatistics
        Get
            Return GrowthChartStatistics.Current
        End Get
    End Property

    ''' <summary>
    ''' Turns the chart's metric axes into standard ones before the series are built: an axis in
    ''' kilograms goes to pounds and one in centimetres to inches (minimum, maximum and interval),
    ''' and each axis title takes its unit. Axes without a unit (months, years, BMI) stay.
    ''' </summary>
    Public Sub ConvertChartToStandard()
        If SelectedContacts.YMeasurement = "kg" Then
            SelectedContacts.YMin = Math.Round(KilogramsToPounds(SelectedContacts.YMin))
            SelectedContacts.YMax = Math.Round(KilogramsToPounds(SelectedContacts.YMax))
            SelectedContacts.YInterval = Math.Max(1, Math.Round(KilogramsToPounds(SelectedContacts.YInterval)))
            SelectedContacts.YMeasurement = "lb"
        ElseIf SelectedContacts.YMeasurement = "cm" Then
            SelectedContacts.YMin = Math.Round(CentimetersToInches(SelectedContacts.YMin))
            SelectedContacts.YMax = Math.Round(CentimetersToInches(SelectedContacts.YMax))
            SelectedContacts.YInterval = Math.Max(1, Math.Round(CentimetersToInches(SelectedContacts.YInterval)))
            SelectedContacts.YMeasurement = "in"
        End If
        If SelectedContacts.XMeasurement = "cm" Then
            SelectedContacts.XMin = Math.Round(CentimetersToInches(SelectedContacts.XMin))
            SelectedContacts.XMax = Math.Round(CentimetersToInches(SelectedContacts.XMax))
            SelectedContacts.XInterval = Math.Max(1, Math.Round(CentimetersToInches(SelectedContacts.XInterval)))
            SelectedContacts.XMeasurement = "in"
        End If
        If SelectedContacts.XMeasurement <> "" Then SelectedContacts.XTitle = SelectedContacts.XTitle & " (" & SelectedContacts.XMeasurement & ")"
        If SelectedContacts.YMeasurement <> "" Then SelectedContacts.YTitle = SelectedContacts.YTitle & " (" & SelectedContacts.YMeasurement & ")"
    End Sub

    ''' <summary>Weight-for-age, birth to 36 months (months on the x-axis).</summary>
    Public Sub SetChartWAI()
        PlotGrowthChart(GrowthIndicator.WeightForAge, 0, 36, Nothing, False, False)
    End Sub

    ''' <summary>Weight-for-age, 2 to 5 years (years on the x-axis).</summary>
    Public Sub SetChartWAC()
        PlotGrowthChart(GrowthIndicator.WeightForAge, 24, 60, Nothing, True, False)
    End Sub

    ''' <summary>Length-for-age, birth to 36 months, recumbent lengths only.</summary>
    Public Sub SetChartLAI()
        PlotGrowthChart(GrowthIndicator.LengthForAge, 0, 36, True, False, False)
    End Sub

    ''' <summary>Head circumference-for-age, birth to 36 months.</summary>
    Public Sub SetChartHAI()
        PlotGrowthChart(GrowthIndicator.HeadCircumferenceForAge, 0, 36, Nothing, False, False)
    End Sub

    ''' <summary>Weight-for-length, birth to 36 months, recumbent lengths only (length on the x-axis).</summary>
    Public Sub SetChartWLI()
        PlotGrowthChart(GrowthIndicator.WeightForLength, 0, 36, True, False, False)
    End Sub

    ''' <summary>BMI-for-age, 2 to 5 years, standing heights only.</summary>
    Public Sub SetChartBMC()
        PlotGrowthChart(GrowthIndicator.BMIForAge, 24, 60, False, True, False)
    End Sub

    ''' <summary>Weight-for-age, 2 to 20 years.</summary>
    Public Sub SetChartWA2()
        PlotGrowthChart(GrowthIndicator.WeightForAge, 24, 240, Nothing, True, False)
    End Sub

    ''' <summary>Stature-for-age, 2 to 20 years, standing heights only.</summary>
    Public Sub SetChartHA2()
        PlotGrowthChart(GrowthIndicator.LengthForAge, 24, 240, False, True, False)
    End Sub

    ''' <summary>BMI-for-age, 2 to 20 years, standing heights only.</summary>
    Public Sub SetChartBM2()
        PlotGrowthChart(GrowthIndicator.BMIForAge, 24, 240, False, True, False)
    End Sub

    ''' <summary>WHO length-for-age, birth to 24 months, recumbent lengths only, with the 2nd and 98th percentiles.</summary>
    Public Sub SetChartWLA()
        PlotGrowthChart(GrowthIndicator.LengthForAge, 0, 24, True, False, True)
    End Sub

    ''' <summary>WHO head circumference-for-age, birth to 24 months, with the 2nd and 98th percentiles.</summary>
    Public Sub SetChartWHA()
        PlotGrowthChart(GrowthIndicator.HeadCircumferenceForAge, 0, 24, Nothing, False, True)
    End Sub

    ''' <summary>WHO weight-for-length, birth to 24 months, recumbent lengths only, with the 2nd and 98th percentiles.</summary>
    Public Sub SetChartWWL()
        PlotGrowthChart(GrowthIndicator.WeightForLength, 0, 24, True, False, True)
    End Sub

    ''' <summary>
    ''' Prenatal weight gain: each of the woman's contacts as its total gain by weeks of gestation,
    ''' against the recommended gain for her body mass index at the first contact (under 18.5: 12.5
    ''' to 18 kg; to 24.9: 11.5 to 16 kg; to 29.9: 7 to 11.5 kg; from 30: 5 to 9 kg), reached
    ''' through 0.5 to 2 kg by the end of week 13: the lower line on the 5th, the upper on the 95th
    ''' and their middle on the mean series.
    ''' </summary>
    Public Sub SetChartWGW()
        Dim measured = WomanContacts.Where(Function(w) w.Contact IsNot Nothing).OrderBy(Function(w) w.Contact.CurrentWeeksGestation).ToList()
        For Each item In measured
            If item.Contact.TotalWeightGain Is Nothing Then Continue For
            Dim gain As Double = Convert.ToDouble(item.Contact.TotalWeightGain.TotalWeightInKiloGrams) * If(item.Contact.IsTotalWeightGainNegative, -1, 1)
            Dim point As New SelectedContact With {.IndependantValue = item.Contact.CurrentWeeksGestation, .DependantValue = If(Metric, gain, KilogramsToPounds(gain))}
            point.ToolTip = String.Format("{0:0.0} {1}", point.DependantValue, If(Metric, "kg", "lb"))
            SelectedContacts.Contacts.Add(point)
        Next

        If Not measured.Any() Then Return
        Dim bmi As Double = Convert.ToDouble(measured(0).Contact.BMI(measured(0).Contact.IsMeasurementStandard))
        Dim low As Double, high As Double
        If bmi < 18.5 Then
            low = 12.5 : high = 18
        ElseIf bmi < 25 Then
            low = 11.5 : high = 16
        ElseIf bmi < 30 Then
            low = 7 : high = 11.5
        Else
            low = 5 : high = 9
        End If
        Dim weeks As Double() = {40, 13, 0}
        Dim lows As Double() = {low, 0.5, 0}
        Dim highs As Double() = {high, 2, 0}
        For i = 0 To weeks.Length - 1
            Dim label = If(i = 0, Visibility.Visible, Visibility.Collapsed)
            Dim lowValue = If(Metric, lows(i), KilogramsToPounds(lows(i)))
            Dim highValue = If(Metric, highs(i), KilogramsToPounds(highs(i)))
            SelectedContacts.GrowthStatistics5Percent.Add(New GrowthStatistic With {.IndependantValue = weeks(i), .DependantValue = lowValue, .ShowLabel = label})
            SelectedContacts.GrowthStatistics95Percent.Add(New GrowthStatistic With {.IndependantValue = weeks(i), .DependantValue = highValue, .ShowLabel = label})
            SelectedContacts.GrowthStatisticsMean.Add(New GrowthStatistic With {.IndependantValue = weeks(i), .DependantValue = (lowValue + highValue) / 2, .ShowLabel = label})
        Next
    End Sub

    ''' <summary>The contact's value of the measure (kg, cm, or kg/m²); Nothing when it was not measured.</summary>
    Private Shared Function MeasuredValue(Indicator As GrowthIndicator, Contact As ChildAnthropometricContact) As Double?
        Dim weight = Convert.ToDouble(Contact.WeightInGrams) / 1000
        Dim length = Convert.ToDouble(Contact.HeightInCentimeters)
        Select Case Indicator
            Case GrowthIndicator.WeightForAge, GrowthIndicator.WeightForLength
                If weight <= 0 Then Return Nothing
                Return weight
            Case GrowthIndicator.LengthForAge
                If length <= 0 Then Return Nothing
                Return length
            Case GrowthIndicator.HeadCircumferenceForAge
                If Not Contact.HeadCircumferenceInCentimeters.HasValue OrElse Contact.HeadCircumferenceInCentimeters.Value <= 0 Then Return Nothing
                Return Convert.ToDouble(Contact.HeadCircumferenceInCentimeters.Value)
            Case Else
                If weight <= 0 OrElse length <= 0 Then Return Nothing
                Return Math.Round(weight / ((length / 100) * (length / 100)), 1)
        End Select
    End Function

    ''' <summary>A measure's value as the chart shows it: pounds or inches in standard units (BMI stays).</summary>
    Private Function ShownValue(Indicator As GrowthIndicator, Value As Double) As Double
        If Metric OrElse Indicator = GrowthIndicator.BMIForAge Then Return Value
        If Indicator = GrowthIndicator.WeightForAge OrElse Indicator = GrowthIndicator.WeightForLength Then Return KilogramsToPounds(Value)
        Return CentimetersToInches(Value)
    End Function

    ''' <summary>
    ''' Builds a child chart: each contact measured from MinMonths to MaxMonths of age (and, when
    ''' Recumbent is given, measured lying down or standing as it says) becomes a point of its value
    ''' by age (in years when InYears) or, for weight-for-length, by length, with its percentile in
    ''' the tooltip; the reference rows of the child's sex in the same range become the percentile
    ''' curves (5th to 95th, and 2nd and 98th when WithTwoAndNinetyEight), labelled at their right end.
    ''' </summary>
    Private Sub PlotGrowthChart(Indicator As GrowthIndicator, MinMonths As Double, MaxMonths As Double, Recumbent As Boolean?, InYears As Boolean, WithTwoAndNinetyEight As Boolean)
        Dim byLength = Indicator = GrowthIndicator.WeightForLength

        For Each item In Contacts
            Dim contact = TryCast(item.Contact, ChildAnthropometricContact)
            If contact Is Nothing Then Continue For
            Dim months = (contact.MeasurementDate - Child.DateOfBirth).TotalDays / 30.4375
            If months < MinMonths OrElse months > MaxMonths Then Continue For
            If Recumbent.HasValue AndAlso contact.IsLengthRecumbent <> Recumbent.Value Then Continue For
            Dim value = MeasuredValue(Indicator, contact)
            If Not value.HasValue Then Continue For
            Dim length = Convert.ToDouble(contact.HeightInCentimeters)
            If byLength AndAlso length <= 0 Then Continue For

            Dim x = If(byLength, length, months)
            Dim reference = Statistics.Nearest(Indicator, Child.Gender, x)
            Dim point As New SelectedContact With {.DependantValue = ShownValue(Indicator, value.Value)}
            point.IndependantValue = If(byLength, If(Metric, length, CentimetersToInches(length)), If(InYears, months / 12, months))
            If reference IsNot Nothing Then point.ToolTip = reference.Percentile(value.Value) & "%"
            SelectedContacts.Contacts.Add(point)
        Next

        Dim rows As IEnumerable(Of GrowthReference)
        Select Case Indicator
            Case GrowthIndicator.WeightForAge : rows = Statistics.WHOWeightToAgeStatistics
            Case GrowthIndicator.LengthForAge : rows = Statistics.StatureToAgeStatistics
            Case GrowthIndicator.WeightForLength : rows = Statistics.WeightToStatureStatistics
            Case GrowthIndicator.HeadCircumferenceForAge : rows = Statistics.HeadCircumferenceToAgeStatistics
            Case Else : rows = Statistics.BMIToAgeStatistics
        End Select
        Dim curveRows = rows.Where(Function(r) r.Gender = Child.Gender AndAlso
                                       If(byLength, True, r.AgeInMonths >= MinMonths AndAlso r.AgeInMonths <= MaxMonths)) _
                            .OrderByDescending(Function(r) If(byLength, r.LengthInCms, r.AgeInMonths)).ToList()

        For i = 0 To curveRows.Count - 1
            Dim row = curveRows(i)
            Dim x = If(byLength, If(Metric, row.LengthInCms, CentimetersToInches(row.LengthInCms)), If(InYears, row.AgeInMonths / 12, row.AgeInMonths))
            Dim label = If(i = 0, Visibility.Visible, Visibility.Collapsed)
            SelectedContacts.GrowthStatisticsMean.Add(New GrowthStatistic With {.IndependantValue = x, .DependantValue = ShownValue(Indicator, row.M), .ShowLabel = label})
            SelectedContacts.GrowthStatistics5Percent.Add(New GrowthStatistic With {.IndependantValue = x, .DependantValue = ShownValue(Indicator, row.C5), .ShowLabel = label})
            SelectedContacts.GrowthStatistics10Percent.Add(New GrowthStatistic With {.IndependantValue = x, .DependantValue = ShownValue(Indicator, row.C10), .ShowLabel = label})
            SelectedContacts.GrowthStatistics25Percent.Add(New GrowthStatistic With {.IndependantValue = x, .DependantValue = ShownValue(Indicator, row.C25), .ShowLabel = label})
            SelectedContacts.GrowthStatistics75Percent.Add(New GrowthStatistic With {.IndependantValue = x, .DependantValue = ShownValue(Indicator, row.C75), .ShowLabel = label})
            SelectedContacts.GrowthStatistics90Percent.Add(New GrowthStatistic With {.IndependantValue = x, .DependantValue = ShownValue(Indicator, row.C90), .ShowLabel = label})
            SelectedContacts.GrowthStatistics95Percent.Add(New GrowthStatistic With {.IndependantValue = x, .DependantValue = ShownValue(Indicator, row.C95), .ShowLabel = label})
            If WithTwoAndNinetyEight Then
                SelectedContacts.GrowthStatistics2Percent.Add(New GrowthStatistic With {.IndependantValue = x, .DependantValue = ShownValue(Indicator, row.C2), .ShowLabel = label})
                SelectedContacts.GrowthStatistics98Percent.Add(New GrowthStatistic With {.IndependantValue = x, .DependantValue = ShownValue(Indicator, row.C98), .ShowLabel = label})
            End If
        Next
    End Sub

End Class
