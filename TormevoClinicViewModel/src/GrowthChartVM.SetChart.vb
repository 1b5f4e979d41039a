' Builds the data behind a growth chart. SetChart first adjusts the axis titles for the current
' unit system, then dispatches on the chart type code to a chart-specific routine that fills the
' SelectedContacts series. SetChartWWA is the weight-for-age routine here: it turns the child's
' measurements under 24 months into plotted points, optionally shifted for prematurity, and adds
' the WHO reference percentile curves for the child's gender. Each routine reads the shared Metric
' flag to choose kilograms or pounds, and SetChart raises the change notification only after the
' chosen routine has filled the series.
Imports System.Windows
Imports Tormevo
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Common
Imports Tormevo.CustomExceptions
Imports Tormevo.MeasurementsAPI
Imports Tormevo.MeasurementsAPI.Classes
Imports Tormevo.Model
Imports Tormevo.Utility.Service

Partial Public Class GrowthChartVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Entry point for drawing the selected chart; the title handling must run before the
    ''' type-specific routine so the axis labels match the units that routine plots in.
    ''' </summary>
    Public Sub SetChart()
        ' In standard units the titles are left to ConvertChartToStandard, and the assignments
        ' below write each title back unchanged.
        If Not Metric Then
            ConvertChartToStandard()
            If SelectedContacts.XMeasurement = "" Then
                SelectedContacts.XTitle = SelectedContacts.XTitle
            End If
            If SelectedContacts.YMeasurement = "" Then
                SelectedContacts.YTitle = SelectedContacts.YTitle
            End If
        Else
            ' In metric mode a non-empty unit is appended to the title's current value in
            ' parentheses, so a title "Age" with unit "months" becomes "Age (months)".
            If SelectedContacts.XMeasurement = "" Then
                SelectedContacts.XTitle = SelectedContacts.XTitle
            Else
                SelectedContacts.XTitle = SelectedContacts.XTitle & " (" & SelectedContacts.XMeasurement & ")"
            End If
            If SelectedContacts.YMeasurement = "" Then
                SelectedContacts.YTitle = SelectedContacts.YTitle
            Else
                SelectedContacts.YTitle = SelectedContacts.YTitle & " (" & SelectedContacts.YMeasurement & ")"
            End If
        End If
        ' A code matching none of these cases fills no series, but the change notification below
        ' is still raised.
        Select Case SelectedChart.ChartTypeCode
            Case "WAI"
                SetChartWAI()
            Case "WAC"
                SetChartWAC()
            Case "LAI"
                SetChartLAI()
            Case "HAC"
                SetChartHAC()
            Case "HAI"
                SetChartHAI()
            Case "WLI"
                SetChartWLI()
            Case "WHC"
                SetChartWHC()
            Case "BMC"
                SetChartBMC()
            Case "WGW"
                SetChartWGW()
            Case "WA2"
                SetChartWA2()
            Case "HA2"
                SetChartHA2()
            Case "BM2"
                SetChartBM2()

            Case "WWA"
                SetChartWWA()
            Case "WLA"
                SetChartWLA()
            Case "WHA"
                SetChartWHA()

            Case "WWL"
                SetChartWWL()


        End Select

        ' Raised after the series are filled so bound chart controls re-read SelectedContacts and
        ' redraw.
        RaisePropertyChanged("SelectedContacts")
    End Sub

    ''' <summary>
    ''' Plots recumbent weights for ages under 24 months against WHO weight-for-age percentiles.
    ''' Points are appended to the SelectedContacts collections, which this method does not clear
    ''' first.
    ''' </summary>
    Public Sub SetChartWWA()

        Dim age As Integer = 0
        Dim couldBePreterm As Boolean = False
        Dim preTermCorrectedExactBirthDate As Date
        ' Prematurity applies when the recorded gestation is at or below the configured cutoff;
        ' age then holds the number of weeks short of full term, not the child's age.
        If Not IsNothing(Child.PregnancyOutcome) AndAlso Child.PregnancyOutcome.WeeksGestation <= Model.SystemConfiguration.Current.WeeksGestationPreTermCutoff Then
            couldBePreterm = True
            age = Model.SystemConfiguration.Current.WeeksGestationFullTerm - Child.PregnancyOutcome.WeeksGestation
            ' The corrected birth date moves the birth date forward by the weeks premature: with a
            ' full term of 40 and a gestation of 32, age is 8 and the date moves 56 days later.
            preTermCorrectedExactBirthDate = DateAdd(DateInterval.WeekOfYear, age, Child.DateOfBirth)
        End If
        Dim WAIToMonths As Double = (age / 52) * 12


        ' The list keeps only contacts measured before 24 months, matching the 0 to 23 month range
        ' of the reference curves below.
        Dim contactList As List(Of ChildAnthropometricContactHistoryItem)

        'first populate the list with only Less than 24 months contacts
        contactList = ((From cont As ChildAnthropometricContactHistoryItem In Contacts Where cont.Contact.AgeAtMeasurementInMonths < 24).ToList)

        ' The adjusted plot is used only when the child counts as preterm and at least one contact
        ' falls in the under-24-month window; otherwise the else branch plots plain ages.
        If couldBePreterm And (From _s As ChildAnthropometricContactHistoryItem In contactList Where _s.Contact.AgeAtMeasurementInMonths < 24).Count > 0 Then
            ' The note repeats the weeks-premature figure computed above, so a gestation of 32
            ' against a full term of 40 reads "8 weeks premature."
            SelectedContacts.ChartNote = "* Age adjusted to reflect " & Model.SystemConfiguration.Current.WeeksGestationFullTerm - Child.PregnancyOutcome.WeeksGestation & " weeks premature."
            For i As Integer = 0 To contactList.Count - 1

                ' Only lying-down length measurements are plotted; contacts measured standing are
                ' skipped in both branches.
                If contactList(i).Contact.IsLengthRecumbent Then

                    Dim contactSerieNoAdjustment As New SelectedContact
                    Dim contactSerieAdjustment As New SelectedContact
                    If Not Me.Metric Then
                        ' The stored weight is scaled by 0.001 into kilograms before any
                        ' conversion, so 3500 becomes 3.5 kg, or its pound equivalent in standard
                        ' mode.
                        contactSerieNoAdjustment.DependantValue = KilogramsToPounds(Convert.ToDouble(contactList(i).Contact.Weight.Weight) * 0.001)
                        contactSerieAdjustment.DependantValue = KilogramsToPounds(Convert.ToDouble(contactList(i).Contact.Weight.Weight) * 0.001)
                    Else
                        contactSerieNoAdjustment.DependantValue = (Convert.ToDouble(contactList(i).Contact.Weight.Weight) * 0.001)
                        contactSerieAdjustment.DependantValue = (Convert.ToDouble(contactList(i).Contact.Weight.Weight) * 0.001)
                    End If
                    If couldBePreterm And contactList(i).Contact.AgeAtMeasurementInMonths < 24 Then
                        ' Corrected age in months is the days since the corrected birth date
                        ' divided by 30.43. A measurement 100 days after birth with 56 days of
                        ' correction gives 44 / 30.43, about 1.45 months.
                        Dim daysOld As Long = DateAndTime.DateDiff(DateInterval.Day, preTermCorrectedExactBirthDate, contactList(i).Contact.MeasurementDate)
                        contactSerieAdjustment.IndependantValue = (daysOld / 30.43)
                        contactSerieAdjustment.ToolTip = contactList(i).Contact.WHOWeightToAgePercentile & "%"
                        ' The adjusted point goes to the main Contacts series with the adjusted
                        ' percentile as its tooltip. The same measurement at its unadjusted age
                        ' goes to OtherContacts with the unadjusted percentile, so both are drawn.
                        SelectedContacts.Contacts.Add(contactSerieAdjustment)
                        contactSerieNoAdjustment.IndependantValue = (Convert.ToDouble(contactList(i).Contact.AgeAtMeasurementInMonths))
                        contactSerieNoAdjustment.ToolTip = contactList(i).Contact.WHOWeightToAgePercentileNoAdjustment & "%"
                        SelectedContacts.OtherContacts.Add(contactSerieNoAdjustment)
                    Else
                        contactSerieNoAdjustment.IndependantValue = (Convert.ToDouble(contactList(i).Contact.AgeAtMeasurementInMonths))
                        contactSerieNoAdjustment.ToolTip = contactList(i).Contact.WHOWeightToAgePercentile & "%"
                        SelectedContacts.OtherContacts.Add(contactSerieNoAdjustment)
                    End If

                End If
            Next
        Else
            'no adjustment needed
            SelectedContacts.ChartNote = ""
            ' Without prematurity, each recumbent contact is plotted once at its recorded age in
            ' the main Contacts series.
            For i As Integer = 0 To contactList.Count - 1
                If contactList(i).Contact.IsLengthRecumbent Then
                    Dim contactSerieNoAdjustment As New SelectedContact
                    If Not Me.Metric Then
                        contactSerieNoAdjustment.DependantValue = KilogramsToPounds(Convert.ToDouble(contactList(i).Contact.Weight.Weight) * 0.001)
                    Else
                        contactSerieNoAdjustment.DependantValue = (Convert.ToDouble(contactList(i).Contact.Weight.Weight) * 0.001)
                    End If
                    contactSerieNoAdjustment.IndependantValue = (Convert.ToDouble(contactList(i).Contact.AgeAtMeasurementInMonths))
                    contactSerieNoAdjustment.ToolTip = contactList(i).Contact.WHOWeightToAgePercentile & "%"
                    SelectedContacts.Contacts.Add(contactSerieNoAdjustment)
                End If
            Next
        End If

        ' Reference rows for the child's gender at ages 0 through 23, ordered oldest first. Each
        ' row supplies the median M and the 2nd to 98th percentile columns.
        Dim GrowthList = From who As WHOWeightToAge In Statistics.WHOWeightToAgeStatistics Where (who.Gender = Child.Gender) And (who.AgeInMonths >= 0) And who.AgeInMonths <= 23 Order By who.AgeInMonths Descending Select who.AgeInMonths, who.M, who.C2, who.C5, who.C10, who.C25, who.C75, who.C90, who.C95, who.C98
        For i As Integer = 0 To GrowthList.Count - 1
            Dim WHOMean As New GrowthStatistic
            Dim WHO2 As New GrowthStatistic
            Dim WHO5 As New GrowthStatistic
            Dim WHO10 As New GrowthStatistic
            Dim WHO25 As New GrowthStatistic
            Dim WHO75 As New GrowthStatistic
            Dim WHO90 As New GrowthStatistic
            Dim WHO95 As New GrowthStatistic
            Dim WHO98 As New GrowthStatistic
            ' Because the rows are ordered oldest first, index 0 is the 23-month row. Only that
            ' point shows a label, so each curve is labelled at its right-hand end.
            If i = 0 Then
                WHOMean.ShowLabel = Visibility.Visible
                WHO2.ShowLabel = Visibility.Visible
                WHO5.ShowLabel = Visibility.Visible
                WHO10.ShowLabel = Visibility.Visible
                WHO25.ShowLabel = Visibility.Visible
                WHO75.ShowLabel = Visibility.Visible
                WHO90.ShowLabel = Visibility.Visible
                WHO95.ShowLabel = Visibility.Visible
                WHO98.ShowLabel = Visibility.Visible
            End If

            ' WHO values are used as kilograms without the 0.001 scaling applied to contact
            ' weights, and are converted to pounds only in standard mode.
            If Not Me.Metric Then
                WHOMean.DependantValue = KilogramsToPounds(Convert.ToDouble(GrowthList.ToList(i).M))
                WHO2.DependantValue = KilogramsToPounds(Convert.ToDouble(GrowthList.ToList(i).C2))
                WHO5.DependantValue = KilogramsToPounds(Convert.ToDouble(GrowthList.ToList(i).C5))
                WHO10.DependantValue = KilogramsToPounds(Convert.ToDouble(GrowthList.ToList(i).C10))
                WHO25.DependantValue = KilogramsToPounds(Convert.ToDouble(GrowthList.ToList(i).C25))
                WHO75.DependantValue = KilogramsToPounds(Convert.ToDouble(GrowthList.ToList(i).C75))
                WHO90.DependantValue = KilogramsToPounds(Convert.ToDouble(GrowthList.ToList(i).C90))
                WHO95.DependantValue = KilogramsToPounds(Convert.ToDouble(GrowthList.ToList(i).C95))
                WHO98.DependantValue = KilogramsToPounds(Convert.ToDouble(GrowthList.ToList(i).C98))
            Else
                WHOMean.DependantValue = Convert.ToDouble(GrowthList.ToList(i).M)
                WHO2.DependantValue = Convert.ToDouble(GrowthList.ToList(i).C2)
                WHO5.DependantValue = Convert.ToDouble(GrowthList.ToList(i).C5)
                WHO10.DependantValue = Convert.ToDouble(GrowthList.ToList(i).C10)
                WHO25.DependantValue = Convert.ToDouble(GrowthList.ToList(i).C25)
                WHO75.DependantValue = Convert.ToDouble(GrowthList.ToList(i).C75)
                WHO90.DependantValue = Convert.ToDouble(GrowthList.ToList(i).C90)
                WHO95.DependantValue = Convert.ToDouble(GrowthList.ToList(i).C95)
                WHO98.DependantValue = Convert.ToDouble(GrowthList.ToList(i).C98)
            End If
            ' Every curve shares the row's age in months as its x value, so the nine series stay
            ' aligned point for point.
            WHOMean.IndependantValue = Convert.ToDouble(GrowthList.ToList(i).AgeInMonths)
            SelectedContacts.GrowthStatisticsMean.Add(WHOMean)
            WHO2.IndependantValue = Convert.ToDouble(GrowthList.ToList(i).AgeInMonths)
            SelectedContacts.GrowthStatistics2Percent.Add(WHO2)
            WHO5.IndependantValue = Convert.ToDouble(GrowthList.ToList(i).AgeInMonths)
            SelectedContacts.GrowthStatistics5Percent.Add(WHO5)
            WHO10.IndependantValue = Convert.ToDouble(GrowthList.ToList(i).AgeInMonths)
            SelectedContacts.GrowthStatistics10Percent.Add(WHO10)
            WHO25.IndependantValue = Convert.ToDouble(GrowthList.ToList(i).AgeInMonths)
            SelectedContacts.GrowthStatistics25Percent.Add(WHO25)
            WHO75.IndependantValue = Convert.ToDouble(GrowthList.ToList(i).AgeInMonths)
            SelectedContacts.GrowthStatistics75Percent.Add(WHO75)
            WHO90.IndependantValue = Convert.ToDouble(GrowthList.ToList(i).AgeInMonths)
            SelectedContacts.GrowthStatistics90Percent.Add(WHO90)
            WHO95.IndependantValue = Convert.ToDouble(GrowthList.ToList(i).AgeInMonths)
            SelectedContacts.GrowthStatistics95Percent.Add(WHO95)
            WHO98.IndependantValue = Convert.ToDouble(GrowthList.ToList(i).AgeInMonths)
            SelectedContacts.GrowthStatistics98Percent.Add(WHO98)


        Next
    End Sub

End Class
