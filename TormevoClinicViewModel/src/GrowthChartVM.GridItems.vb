' Builds the table rows that go with a growth chart, for either a child or a pregnant woman, and
' switches which chart and grid panels are shown. Child rows come from Contacts. Their percentile
' columns depend on age in months, recumbent or standing measurement, the selected chart code and
' whether a gestation adjustment applies, and every value is formatted as display text. For a
' woman, SetAvailableWomanChartList picks the first "PR" chart, builds a new SelectedContacts and
' EDDList, then calls SetWomanGridItems, SetEDDList and SetChart in that order. Rows are only ever
' appended to SelectedContacts, so a new instance must be in place before the rows are built
' again.
Imports System.Windows
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Lookup

Partial Public Class GrowthChartVM
    Inherits ViewModelBase

#Region "Private Properties"

    ''' <summary>
    ''' Pregnancy record read by the woman-chart methods. SetAvailableWomanChartList, SetEDDList and
    ''' SetWomanGridItems all dereference it, so it must be assigned before any of them runs.
    ''' </summary>
    Private m_Pregnancy As Pregnancy
#End Region

    'Set Values returned from database to ChildGridItem list for display on the View
    Public Sub SetChildGridItems()
        Dim totalWeeksGest As Integer = 0
        Dim HasPregOutcome As Boolean = False
        Dim recDOB As Date
        Dim i As Integer
        ' The gestation adjustment applies only when an outcome exists and reports 37 weeks or
        ' fewer. Otherwise totalWeeksGest stays 0, the age threshold is 0, and in practice every
        ' contact takes the full-row path.
        If Not IsNothing(Child.PregnancyOutcome) Then
            If Child.PregnancyOutcome.WeeksGestation <= 37 Then

                If Not IsDBNull(Child.PregnancyOutcome.WeeksGestation) Then

                    HasPregOutcome = True
                    ' Counts the weeks short of 40. For example, 32 weeks gives 8. HasPregOutcome
                    ' also adds the " (A)" marker to the length, weight and head-circumference
                    ' percentiles of children under 24 months.
                    totalWeeksGest = 40 - Child.PregnancyOutcome.WeeksGestation
                    recDOB = DateAdd(DateInterval.WeekOfYear, totalWeeksGest, Child.DateOfBirth)
                End If
            End If
        End If


        For i = 0 To Contacts.Count - 1
            ' Turns the missing weeks into months using the "/" operator, which gives a Double.
            ' For example, 8 / 52 * 12 ≈ 1.846, so a contact measured at 1.5 months goes to the
            ' pre-term branch, while one at 2 months gets a full row.
            Dim ageInMonths As Double = totalWeeksGest / 52 * 12
            If Convert.ToDouble(Contacts(i).Contact.AgeAtMeasurementInMonths) >= ageInMonths Then
                Dim cgi As New ChildGridItem()
                cgi.ContactDate = Contacts(i).Contact.MeasurementDate
                cgi.AgeAtMeasurementDisplay = Contacts(i).Contact.AgeAtMeasurementDisplay
                ' Weight-gain columns are filled only when the expected gain's ounces are zero or
                ' more and the contact is not the last one in the list. Otherwise both gain
                ' columns are left unset.
                If (Contacts(i).ExpectedWeightGain.Ounces >= 0) AndAlso (i <> Contacts.Count - 1) Then
                    If IsMeasurementStandard Then
                        cgi.ExpectedWeightGain = String.Format("{0} lb, {1} oz", Contacts(i).ExpectedWeightGain.Pounds,
                                                               Contacts(i).ExpectedWeightGain.Ounces)
                        ' The negative flag puts a minus sign before both parts of the actual
                        ' gain. For example, a gain of 1 lb 3 oz flagged as negative displays as
                        ' "-1 lb, -3 oz".
                        If Contacts(i).IsIncrementalWeightGainNegative Then
                            cgi.TotalWeightGain = String.Format("-{0} lb, -{1} oz",
                                                                Contacts(i).ActualWeightGain.Pounds,
                                                                Contacts(i).ActualWeightGain.Ounces)
                        Else
                            cgi.TotalWeightGain = String.Format("{0} lb, {1} oz",
                                                                Contacts(i).ActualWeightGain.Pounds,
                                                                Contacts(i).ActualWeightGain.Ounces)
                        End If
                    Else
                        cgi.ExpectedWeightGain = String.Format("{0} k, {1} gm", Contacts(i).ExpectedWeightGain.Kilograms,
                                                               Contacts(i).ExpectedWeightGain.Grams)
                        If Contacts(i).IsIncrementalWeightGainNegative Then
                            cgi.TotalWeightGain = String.Format("-{0} k, -{1} gm",
                                                                Contacts(i).ActualWeightGain.Kilograms,
                                                                Contacts(i).ActualWeightGain.Grams)
                        Else
                            cgi.TotalWeightGain = String.Format("{0} k, {1} gm",
                                                                Contacts(i).ActualWeightGain.Kilograms,
                                                                Contacts(i).ActualWeightGain.Grams)
                        End If
                    End If
                End If

                ' From 24 months on, a recumbent measurement taken before 36 months keeps
                ' length-for-age and weight-for-length and blanks BMI. Anything else puts the
                ' stature-for-age percentile into the length column, shows BMI-for-age and blanks
                ' weight-for-length.
                If Contacts(i).Contact.AgeAtMeasurementInMonths >= 24 Then
                    If Contacts(i).Contact.AgeAtMeasurementInMonths < 36 And Contacts(i).Contact.IsLengthRecumbent Then
                        cgi.LengthToAgePercentile = Contacts(i).Contact.LengthToAgePercentile & "%"
                        cgi.WeightToLengthPercentile = Contacts(i).Contact.WeightToLengthPercentile & "%"
                        cgi.BMIToAgePercentile = "N/A"
                    Else
                        cgi.LengthToAgePercentile = Contacts(i).Contact.StatureToAgePercentile & "%"
                        cgi.BMIToAgePercentile = Contacts(i).Contact.BMIToAgePercentile(IsMeasurementStandard) & "%"
                        cgi.WeightToLengthPercentile = "N/A"
                    End If
                    cgi.WeightToAgePercentile = Contacts(i).Contact.WeightToAgePercentile & "%"
                    cgi.HCToAgePercentile = Contacts(i).Contact.HCToAgePercentile & "%"

                Else
                    ' Under 24 months, these seven chart codes switch to the WHO-prefixed
                    ' percentile properties, and any other code uses the plain ones. In both cases
                    ' weight-for-length never gets the " (A)" marker.
                    If SelectedChart.ChartTypeCode = "WWA" Or SelectedChart.ChartTypeCode = "WLA" Or SelectedChart.ChartTypeCode = "WHA" Or SelectedChart.ChartTypeCode = "WWL" Or SelectedChart.ChartTypeCode = "WA2" Or SelectedChart.ChartTypeCode = "HA2" Or SelectedChart.ChartTypeCode = "BM2" Then
                        If HasPregOutcome Then

                            cgi.LengthToAgePercentile = Contacts(i).Contact.WHOLengthToAgePercentile & "% (A)"
                            cgi.WeightToLengthPercentile = Contacts(i).Contact.WHOWeightToLengthPercentile & "%"
                            cgi.WeightToAgePercentile = Contacts(i).Contact.WHOWeightToAgePercentile & "% (A)"
                            cgi.HCToAgePercentile = Contacts(i).Contact.WHOHCToAgePercentile & "% (A)"
                        Else
                            cgi.LengthToAgePercentile = Contacts(i).Contact.WHOLengthToAgePercentile & "%"
                            cgi.WeightToLengthPercentile = Contacts(i).Contact.WHOWeightToLengthPercentile & "%"
                            cgi.WeightToAgePercentile = Contacts(i).Contact.WHOWeightToAgePercentile & "%"
                            cgi.HCToAgePercentile = Contacts(i).Contact.WHOHCToAgePercentile & "%"
                        End If

                    Else
                        If HasPregOutcome Then
                            cgi.LengthToAgePercentile = Contacts(i).Contact.LengthToAgePercentile & "% (A)"
                            cgi.WeightToLengthPercentile = Contacts(i).Contact.WeightToLengthPercentile & "%"
                            cgi.WeightToAgePercentile = Contacts(i).Contact.WeightToAgePercentile & "% (A)"
                            cgi.HCToAgePercentile = Contacts(i).Contact.HCToAgePercentile & "% (A)"
                        Else
                            cgi.LengthToAgePercentile = Contacts(i).Contact.LengthToAgePercentile & "%"
                            cgi.WeightToLengthPercentile = Contacts(i).Contact.WeightToLengthPercentile & "%"
                            cgi.WeightToAgePercentile = Contacts(i).Contact.WeightToAgePercentile & "%"
                            cgi.HCToAgePercentile = Contacts(i).Contact.HCToAgePercentile & "%"
                        End If

                    End If
                    ' BMI-for-age is never shown for contacts under 24 months.
                    cgi.BMIToAgePercentile = "N/A"
                End If

                'Make sure to show N/A for head circumference percentile if value isn't provided.
                If Not CType(Contacts(i).Contact, ChildAnthropometricContact).HeadCircumferenceInCentimeters.HasValue Then
                    ' Comes after the age branches so that it overrides any head-circumference
                    ' percentile they wrote.
                    cgi.HCToAgePercentile = "N/A"
                End If

                'Set BMI and measurement type.
                If Contacts(i).Contact.IsLengthRecumbent Then
                    cgi.MeasurementType = "Recumbent"
                    cgi.BMI = "N/A"
                Else
                    cgi.MeasurementType = "Standing"
                    cgi.BMI = Contacts(i).Contact.BMI(IsMeasurementStandard)
                End If


                ' The units for height and weight follow the Metric flag, while the weight gains
                ' and BMI above follow IsMeasurementStandard. The height text ends in " (R)" for
                ' recumbent or " (S)" for standing.
                If Metric Then
                    If Contacts(i).Contact.IsLengthRecumbent Then
                        cgi.Height = String.Format("{0} cm",
                                                   Contacts(i).Contact.Height.TotalCentimeters) & " (R)"
                    Else
                        cgi.Height = String.Format("{0} cm",
                                                   Contacts(i).Contact.Height.TotalCentimeters) & " (S)"
                    End If

                    cgi.Weight = String.Format("{0} kg, {1} gm", Contacts(i).Contact.Weight.Kilograms,
                                               Contacts(i).Contact.Weight.Grams)
                Else
                    ' Joins the whole inches and the fraction text with a space, and Trim strips
                    ' any leading or trailing spaces from the result. The format string then adds
                    ' its own leading space before the number.
                    Dim totalImperialHeight As String = Trim(Contacts(i).Contact.Height.TotalInches & " " & Contacts(i).Contact.Height.InchFractions.Value)
                    If Contacts(i).Contact.IsLengthRecumbent Then
                        cgi.Height = String.Format(" {0} in",
                                                   totalImperialHeight) & " (R)"
                    Else
                        cgi.Height = String.Format(" {0} in",
                                                   totalImperialHeight) & " (S)"
                    End If

                    cgi.Weight = String.Format("{0} lb, {1} oz", Contacts(i).Contact.Weight.Pounds,
                                               Contacts(i).Contact.Weight.Ounces)
                End If
                ' Nothing here clears ChildGridItems, so each call adds one more row per contact.
                ' ClearChart and the woman path are the places that swap in a new
                ' SelectedContacts.
                SelectedContacts.ChildGridItems.Add(cgi)
            Else
                ' Pre-term rows always show N/A for length-, weight- and
                ' head-circumference-for-age, and they never get weight-gain text.
                Dim preTermItem As New ChildGridItem()
                preTermItem.ContactDate = Contacts(i).Contact.MeasurementDate
                preTermItem.AgeAtMeasurementDisplay = Contacts(i).Contact.AgeAtMeasurementDisplay
                preTermItem.LengthToAgePercentile = "N/A"
                preTermItem.WeightToAgePercentile = "N/A"
                preTermItem.HCToAgePercentile = "N/A"

                ' This test is strictly greater than 24, unlike the ">= 24" test in the full-row
                ' branch. So a contact at exactly 24 months takes the under-24 path here.
                If Contacts(i).Contact.AgeAtMeasurementInMonths > 24 Then
                    If Contacts(i).Contact.AgeAtMeasurementInMonths < 36 And Contacts(i).Contact.IsLengthRecumbent Then
                        preTermItem.WeightToLengthPercentile = Contacts(i).Contact.WeightToLengthPercentile & "%"
                        preTermItem.BMIToAgePercentile = "N/A"
                    Else
                        preTermItem.WeightToLengthPercentile = "N/A"
                        preTermItem.BMIToAgePercentile = Contacts(i).Contact.BMIToAgePercentile(IsMeasurementStandard) & "%"
                    End If
                Else
                    ' This list has only four of the seven codes used in the full-row branch. Both
                    ' HasPregOutcome arms assign the same values, so only the chart code changes
                    ' the result.
                    If SelectedChart.ChartTypeCode = "WWA" Or SelectedChart.ChartTypeCode = "WLA" Or SelectedChart.ChartTypeCode = "WHA" Or SelectedChart.ChartTypeCode = "WWL" Then
                        If HasPregOutcome Then
                            preTermItem.BMIToAgePercentile = "N/A"
                            preTermItem.WeightToLengthPercentile = Contacts(i).Contact.WHOWeightToLengthPercentile & "%"
                        Else
                            preTermItem.BMIToAgePercentile = "N/A"
                            preTermItem.WeightToLengthPercentile = Contacts(i).Contact.WHOWeightToLengthPercentile & "%"
                        End If
                    Else
                        If HasPregOutcome Then
                            preTermItem.BMIToAgePercentile = "N/A"
                            preTermItem.WeightToLengthPercentile = Contacts(i).Contact.WeightToLengthPercentile & "%"
                        Else
                            preTermItem.BMIToAgePercentile = "N/A"
                            preTermItem.WeightToLengthPercentile = Contacts(i).Contact.WeightToLengthPercentile & "%"
                        End If
                    End If
                End If

                If Contacts(i).Contact.IsLengthRecumbent Then
                    preTermItem.MeasurementType = "Recumbent"
                    preTermItem.BMI = "N/A"
                Else
                    preTermItem.MeasurementType = "Standing"
                    preTermItem.BMI = Contacts(i).Contact.BMI(IsMeasurementStandard)
                End If

                If Metric Then
                    If Contacts(i).Contact.IsLengthRecumbent Then
                        preTermItem.Height = String.Format("{0} cm",
                                                           Contacts(i).Contact.Height.TotalCentimeters) & " (R)"
                    Else
                        preTermItem.Height = String.Format("{0} cm",
                                                           Contacts(i).Contact.Height.TotalCentimeters) & " (S)"
                    End If

                    preTermItem.Weight = String.Format("{0} kg, {1} gm", Contacts(i).Contact.Weight.Kilograms,
                                                       Contacts(i).Contact.Weight.Grams)
                Else
                    Dim imperialHeight As String = Trim(Contacts(i).Contact.Height.TotalInches & " " & Contacts(i).Contact.Height.InchFractions.Value)
                    If Contacts(i).Contact.IsLengthRecumbent Then
                        preTermItem.Height = String.Format(" {0} in",
                                                           imperialHeight) & " (R)"
                    Else
                        preTermItem.Height = String.Format(" {0} in",
                                                           imperialHeight) & " (S)"
                    End If

                    preTermItem.Weight = String.Format("{0} lb, {1} oz", Contacts(i).Contact.Weight.Pounds,
                                                       Contacts(i).Contact.Weight.Ounces)
                End If
                SelectedContacts.ChildGridItems.Add(preTermItem)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The condition does not depend on i. When WomanContacts is non-empty and the pregnancy
    ''' qualifies, the body runs once and Exit For ends the loop. When WomanContacts is empty,
    ''' nothing happens at all.
    ''' </summary>
    Private Sub SetAvailableWomanChartList()
        Dim i As Integer
        For i = 0 To WomanContacts.Count - 1
            ' The pregnancy qualifies when the woman exists, her WIC category has the same text as
            ' Pregnant, and LatestEDD is later than 14 days before today.
            If Not m_Pregnancy.Woman Is Nothing AndAlso m_Pregnancy.Woman.WicCategory.ToString() = Model.WicCategory.Pregnant.ToString() AndAlso m_Pregnancy.LatestEDD > TormevoDate.Today.AddDays(-14).Date Then
                AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(chartType) chartType.TargetCode = "PR").ToList()
                ' Assumes at least one chart type has TargetCode "PR", because index 0 is read
                ' without a check.
                SelectedChart = AvailableCharts(0)
                EDDList = New EDDList()
                SelectedContacts = New SelectedContacts()
                SelectedContacts.ChartTitle = SelectedChart.Name
                SelectedContacts.XTitle = SelectedChart.XTitle
                SelectedContacts.XMin = SelectedChart.XMin
                SelectedContacts.XMax = SelectedChart.XMax
                SelectedContacts.XInterval = SelectedChart.XInterval
                SelectedContacts.XMeasurement = SelectedChart.XMeasurement
                SelectedContacts.YTitle = SelectedChart.YTitle
                SelectedContacts.YMin = SelectedChart.YMin
                SelectedContacts.YMax = SelectedChart.YMax
                SelectedContacts.YInterval = SelectedChart.YInterval
                SelectedContacts.YMeasurement = SelectedChart.YMeasurement
                ' Raised before the grid and EDD lists are filled, because SetWomanGridItems and
                ' SetEDDList add to the new SelectedContacts and EDDList created just above.
                RaisePropertyChanged("SelectedContacts")
                SetWomanGridItems()
                SetEDDList()
                SetChart()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the EDD choices from the stored history plus the current LatestEDD, each formatted as
    ''' MM/dd/yyyy text. Items are added to EDDList, which must already exist.
    ''' </summary>
    Public Sub SetEDDList()
        Dim i As Integer
        Dim eddItems As New List(Of EDDListItem)()
        Dim eddItem As EDDListItem
        Dim historyItems As IList(Of EDDHistory) = EDDHistory.GetEDDHistory(m_Pregnancy.ID)
        Dim distinctEdds As IEnumerable(Of String)

        For i = 0 To historyItems.Count - 1
            eddItem = New EDDListItem()
            eddItem.EDD = Format(historyItems(i).EDD, "MM/dd/yyyy")
            eddItems.Add(eddItem)
        Next

        eddItem = New EDDListItem()
        eddItem.EDD = Format(m_Pregnancy.LatestEDD.Value, "MM/dd/yyyy")
        eddItems.Add(eddItem)

        ' Duplicates are removed by comparing the formatted text, so a history entry that matches
        ' the latest EDD, or another entry, appears only once.
        distinctEdds = eddItems.Select(Function(item) item.EDD).Distinct()
        For i = 0 To distinctEdds.Count() - 1
            Dim newItem As New EDDListItem()
            newItem.EDD = distinctEdds.ToList()(i)
            EDDList.EDDListItems.Add(newItem)
        Next
        ' The selection always matches a list item, because LatestEDD was added to eddItems before
        ' the duplicates were removed.
        EDDList.SelectedEDD = Format(m_Pregnancy.LatestEDD.Value, "MM/dd/yyyy")
    End Sub

    ''' <summary>
    ''' Adds one WomanGridItem per contact and then a final synthetic pre-pregnancy row. Like the
    ''' child rows, it appends and never clears.
    ''' </summary>
    Public Sub SetWomanGridItems()
        Dim wgi As WomanGridItem
        Dim i As Integer

        For i = 0 To WomanContacts.Count - 1
            wgi = New WomanGridItem()
            wgi.ContactDate = WomanContacts(i).Contact.MeasurementDate
            wgi.AgeAtMeasurementDisplay = WomanContacts(i).Contact.AgeAtMeasurementDisplay
            wgi.BMI = Convert.ToDouble(WomanContacts(i).Contact.BMI(IsMeasurementStandard))
            wgi.WeeksGestation = WomanContacts(i).Contact.CurrentWeeksGestation
            wgi.GestationPeriod = WomanContacts(i).Contact.GestationPeriod

            If Metric Then
                ' Metric height is the length rounded to one decimal place, in centimetres.
                wgi.Height = String.Format("{0} cm",
                                           Math.Round(WomanContacts(i).Contact.Height.Length, 1))
                wgi.Weight = String.Format("{0} kg, {1} gm", WomanContacts(i).Contact.Weight.Kilograms,
                                           WomanContacts(i).Contact.Weight.Grams)
                ' Unlike the child rows, only the kilogram or pound part gets the minus sign. For
                ' example, "-1 kg, 200 gm".
                If WomanContacts(i).Contact.IsTotalWeightGainNegative Then
                    wgi.TotalWeightGain = String.Format("-{0} kg, {1} gm",
                                                        WomanContacts(i).Contact.TotalWeightGain.Kilograms,
                                                        WomanContacts(i).Contact.TotalWeightGain.Grams)
                Else
                    wgi.TotalWeightGain = String.Format("{0} kg, {1} gm",
                                                        WomanContacts(i).Contact.TotalWeightGain.Kilograms,
                                                        WomanContacts(i).Contact.TotalWeightGain.Grams)
                End If

                ' Expected gain shows N/A when it is missing or its total in grams is zero or
                ' less.
                If Not (IsNothing(WomanContacts(i).Contact.ExpectedWeightGain)) AndAlso WomanContacts(i).Contact.ExpectedWeightGain.TotalWeightInGrams > 0 Then
                    wgi.ExpectedWeightGain = String.Format("{0} kg, {1} gm", WomanContacts(i).Contact.ExpectedWeightGain.Kilograms, WomanContacts(i).Contact.ExpectedWeightGain.Grams)
                Else
                    wgi.ExpectedWeightGain = "N/A"
                End If
            Else
                Dim totalImperialHeight As String = Trim(WomanContacts(i).Contact.Height.TotalInches & " " & WomanContacts(i).Contact.Height.InchFractions.Value)
                wgi.Height = String.Format(" {0} in",
                                           totalImperialHeight)
                wgi.Weight = String.Format("{0} lb, {1} oz", WomanContacts(i).Contact.Weight.Pounds,
                                           WomanContacts(i).Contact.Weight.Ounces)
                If WomanContacts(i).Contact.IsTotalWeightGainNegative Then
                    wgi.TotalWeightGain = String.Format("-{0} lb, {1} oz",
                                                        WomanContacts(i).Contact.TotalWeightGain.Pounds,
                                                        WomanContacts(i).Contact.TotalWeightGain.Ounces)
                Else
                    wgi.TotalWeightGain = String.Format("{0} lb, {1} oz",
                                                        WomanContacts(i).Contact.TotalWeightGain.Pounds,
                                                        WomanContacts(i).Contact.TotalWeightGain.Ounces)
                End If

                If Not (IsNothing(WomanContacts(i).Contact.ExpectedWeightGain)) AndAlso WomanContacts(i).Contact.ExpectedWeightGain.TotalWeightInGrams > 0 Then
                    wgi.ExpectedWeightGain = String.Format("{0} lb, {1} oz", WomanContacts(i).Contact.ExpectedWeightGain.Pounds, WomanContacts(i).Contact.ExpectedWeightGain.Ounces)
                Else
                    wgi.ExpectedWeightGain = "N/A"
                End If
            End If
            SelectedContacts.WomanGridItems.Add(wgi)
        Next

        'Create a fake "Contact" for the Pre-Pregnancy event.
        Dim womanPreGridItem As New WomanGridItem()
        Dim preggoAgeYear As Integer
        Dim preggoAgeMonth As Integer

        ' Months are whatever is left over after the whole years. For example, AgeInYears 27 and
        ' AgeInMonths 329 give 329 − 324 = 5, shown as "27 Years and 5 Months". With no
        ' AgeAtConception, both values stay 0.
        If Not m_Pregnancy.AgeAtConception Is Nothing Then
            preggoAgeYear = m_Pregnancy.AgeAtConception.AgeInYears
            preggoAgeMonth = m_Pregnancy.AgeAtConception.AgeInMonths - (preggoAgeYear * 12)
        End If
        womanPreGridItem.AgeAtMeasurementDisplay = preggoAgeYear & " Years and " & preggoAgeMonth & " Months"

        ' The row's date comes from the LMP, converted to text and back to a Date with CDate.
        womanPreGridItem.ContactDate = CDate(m_Pregnancy.LMP.ToString())
        ' A missing pre-pregnancy BMI is shown as 0. Height and expected gain are never set on
        ' this row.
        womanPreGridItem.BMI = Convert.ToDouble(If(m_Pregnancy.PrePregnancyBMI.HasValue,
                                                   m_Pregnancy.PrePregnancyBMI.Value,
                                                   Decimal.Zero))
        womanPreGridItem.WeeksGestation = 0
        womanPreGridItem.GestationPeriod = 0
        If Metric Then
            womanPreGridItem.Weight = String.Format("{0} kg, {1} gm", m_Pregnancy.PrePregnancyWeight.Kilograms,
                                                    m_Pregnancy.PrePregnancyWeight.Grams)
            womanPreGridItem.TotalWeightGain = "0 kg, 0 gm"
        Else
            womanPreGridItem.Weight = String.Format("{0} lb, {1} oz", m_Pregnancy.PrePregnancyWeight.Pounds,
                                                    m_Pregnancy.PrePregnancyWeight.Ounces)
            womanPreGridItem.TotalWeightGain = "0 lb 0 oz"
        End If
        SelectedContacts.WomanGridItems.Add(womanPreGridItem)
    End Sub

    ''' <summary>
    ''' Hidden keeps a panel's layout space while Collapsed removes it. The child settings hide the
    ''' EDD selector with Hidden, while the woman no-contacts setting collapses it. In the
    ''' no-contacts cases the grid stays visible and the no-chart panel replaces the chart.
    ''' </summary>
    Public Sub SetVisibility(Setting As VisibilitySetting)
        Select Case Setting
            Case VisibilitySetting.ChildContacts
                ChartTypeVisibility = Visibility.Visible
                ChartVisibility = Visibility.Visible
                NoChartVisibility = Visibility.Collapsed
                EDDVisibility = Visibility.Hidden
                WomanGridVisibility = Visibility.Collapsed
                ChildGridVisibility = Visibility.Visible
            Case VisibilitySetting.ChildNoContacts
                ChartTypeVisibility = Visibility.Collapsed
                ChartVisibility = Visibility.Collapsed
                NoChartVisibility = Visibility.Visible
                EDDVisibility = Visibility.Hidden
                WomanGridVisibility = Visibility.Collapsed
                ChildGridVisibility = Visibility.Visible
            Case VisibilitySetting.WomanContacts
                EDDVisibility = Visibility.Visible
                ChartVisibility = Visibility.Visible
                NoChartVisibility = Visibility.Collapsed
                WomanGridVisibility = Visibility.Visible
                ChildGridVisibility = Visibility.Collapsed
                ChartTypeVisibility = Visibility.Collapsed
            Case VisibilitySetting.WomanNoContacts
                EDDVisibility = Visibility.Collapsed
                ChartVisibility = Visibility.Collapsed
                NoChartVisibility = Visibility.Visible
                WomanGridVisibility = Visibility.Visible
                ChildGridVisibility = Visibility.Collapsed
                ChartTypeVisibility = Visibility.Collapsed
        End Select
    End Sub

    ''' <summary>
    ''' Replaces SelectedContacts with a placeholder that has a "Loading..." title and 0–100 axes in
    ''' steps of 1. This also drops any earlier grid rows, and the change notification makes the
    ''' view bind to the new instance.
    ''' </summary>
    Public Sub ClearChart()
        SelectedContacts = New SelectedContacts()
        SelectedContacts.ChartTitle = "Loading..."
        SelectedContacts.XTitle = ""
        SelectedContacts.XMin = 0
        SelectedContacts.XMax = 100
        SelectedContacts.XInterval = 1
        SelectedContacts.XMeasurement = ""
        SelectedContacts.YTitle = ""
        SelectedContacts.YMin = 0
        SelectedContacts.YMax = 100
        SelectedContacts.YInterval = 1
        SelectedContacts.YMeasurement = ""
        RaisePropertyChanged("SelectedContacts")
    End Sub

End Class
