' Builds the plotted data for two child growth charts: stature against age and weight against
' stature, both for measurements taken between 24 and 60 months of age. Each method first adds the
' child's own standing measurements to SelectedContacts.Contacts. It then adds seven reference
' curves (the mean and the 5th, 10th, 25th, 75th, 90th and 95th percentiles) to the matching
' GrowthStatistics collections. When Metric is False, values pass through CentimetersToInches and
' KilogramsToPounds, so measured points and reference curves share one unit. Both methods only add
' to these collections and clear nothing, so calling one twice plots every point twice.
Imports System.Windows
Imports Tormevo.Model

Partial Public Class GrowthChartVM
    Inherits ViewModelBase

    Public Sub SetChartHAC()

        ' Keeps contacts aged 24 to 60 months inclusive: 23 months is dropped, 24 and 60 are kept.
        ' VB's And evaluates both comparisons, which is harmless here.
        Dim contactItems = Me.Contacts.Where(Function(_i) _i.Contact.AgeAtMeasurementInMonths >= 24 And _i.Contact.AgeAtMeasurementInMonths <= 60).ToList
        Dim chartContact As SelectedContact
        'Height to Age Child datasource
        For i = 0 To contactItems.Count - 1
            ' Only standing heights are plotted; recumbent length measurements are skipped and get
            ' no point or tooltip.
            If contactItems(i).Contact.IsLengthRecumbent = False Then
                chartContact = New SelectedContact
                If Me.Metric = False Then
                    ' DirectCast requires the contact to be an AnthropometricContact and throws
                    ' InvalidCastException for any other type. Height.Length is treated as
                    ' centimetres and converted to inches for the imperial chart.
                    chartContact.DependantValue = CentimetersToInches(Convert.ToDouble(DirectCast(contactItems(i).Contact, Tormevo.Model.AnthropometricContact).Height.Length))
                Else
                    chartContact.DependantValue = Convert.ToDouble(DirectCast(contactItems(i).Contact, Tormevo.Model.AnthropometricContact).Height.Length)
                End If
                ' The tooltip is the stored percentile with a percent sign, so a percentile of 75
                ' shows as "75%".
                chartContact.ToolTip = contactItems(i).Contact.StatureToAgePercentile & "%"
                ' The x axis is in years. VB's / operator returns a Double, so 30 months gives 2.5
                ' rather than a truncated 2.
                chartContact.IndependantValue = contactItems(i).Contact.AgeAtMeasurementInMonths / 12
                Me.SelectedContacts.Contacts.Add(chartContact)
            End If
        Next

        ' Reference rows must match the child's gender and fall between 24 and 60.5 months. The
        ' 60.5 bound keeps a half-month row past the 60-month contact cutoff. Descending order
        ' puts the oldest age at index 0.
        Dim heightToAge = From i In Me.Statistics.StatureToAgeStatistics
                          Where i.Gender = Me.Child.Gender And i.AgeInMonths >= 24 And i.AgeInMonths <= 60.5
                          Order By i.AgeInMonths Descending
                          Select i.AgeInMonths, i.M, i.C5, i.C10, i.C25, i.C75, i.C90, i.C95

        ' Count and each ToList(i) re-evaluate the query, and every ToList(i) builds a fresh list
        ' before taking element i. Index i therefore always refers to the same descending row.
        For i = 0 To heightToAge.Count - 1

            ' Each reference row produces one point on each of the seven curves, all at the same x
            ' position.
            Dim growthStatisticMean = New GrowthStatistic
            Dim growthStatistic5Percent = New GrowthStatistic
            Dim growthStatistic10Percent = New GrowthStatistic
            Dim growthStatistic25Percent = New GrowthStatistic
            Dim growthStatistic75Percent = New GrowthStatistic
            Dim growthStatistic90Percent = New GrowthStatistic
            Dim growthStatistic95Percent = New GrowthStatistic

            ' Only the first row, which is the oldest age because of the descending sort, sets
            ' ShowLabel to Visible. This places each curve's label at its right-hand end; later
            ' rows keep the GrowthStatistic default.
            If i = 0 Then
                growthStatisticMean.ShowLabel = Windows.Visibility.Visible
                growthStatistic5Percent.ShowLabel = Windows.Visibility.Visible
                growthStatistic10Percent.ShowLabel = Windows.Visibility.Visible
                growthStatistic25Percent.ShowLabel = Windows.Visibility.Visible
                growthStatistic75Percent.ShowLabel = Windows.Visibility.Visible
                growthStatistic90Percent.ShowLabel = Windows.Visibility.Visible
                growthStatistic95Percent.ShowLabel = Windows.Visibility.Visible
            End If

            ' Reference values are converted with the same CentimetersToInches call as the
            ' measured heights, keeping points and curves in one unit.
            If Me.Metric = False Then
                growthStatisticMean.DependantValue = CentimetersToInches(Convert.ToDouble(heightToAge.ToList(i).M))
                growthStatistic5Percent.DependantValue = CentimetersToInches(Convert.ToDouble(heightToAge.ToList(i).C5))
                growthStatistic10Percent.DependantValue = CentimetersToInches(Convert.ToDouble(heightToAge.ToList(i).C10))
                growthStatistic25Percent.DependantValue = CentimetersToInches(Convert.ToDouble(heightToAge.ToList(i).C25))
                growthStatistic75Percent.DependantValue = CentimetersToInches(Convert.ToDouble(heightToAge.ToList(i).C75))
                growthStatistic90Percent.DependantValue = CentimetersToInches(Convert.ToDouble(heightToAge.ToList(i).C90))
                growthStatistic95Percent.DependantValue = CentimetersToInches(Convert.ToDouble(heightToAge.ToList(i).C95))
            Else
                growthStatisticMean.DependantValue = Convert.ToDouble(heightToAge.ToList(i).M)
                growthStatistic5Percent.DependantValue = Convert.ToDouble(heightToAge.ToList(i).C5)
                growthStatistic10Percent.DependantValue = Convert.ToDouble(heightToAge.ToList(i).C10)
                growthStatistic25Percent.DependantValue = Convert.ToDouble(heightToAge.ToList(i).C25)
                growthStatistic75Percent.DependantValue = Convert.ToDouble(heightToAge.ToList(i).C75)
                growthStatistic90Percent.DependantValue = Convert.ToDouble(heightToAge.ToList(i).C90)
                growthStatistic95Percent.DependantValue = Convert.ToDouble(heightToAge.ToList(i).C95)
            End If

            ' Every curve uses the same age in years as its x value. For example, a 36-month row
            ' sits at 3.0 on all seven series.
            growthStatisticMean.IndependantValue = Convert.ToDouble(heightToAge.ToList(i).AgeInMonths / 12)
            Me.SelectedContacts.GrowthStatisticsMean.Add(growthStatisticMean)

            growthStatistic5Percent.IndependantValue = Convert.ToDouble(heightToAge.ToList(i).AgeInMonths / 12)
            Me.SelectedContacts.GrowthStatistics5Percent.Add(growthStatistic5Percent)

            growthStatistic10Percent.IndependantValue = Convert.ToDouble(heightToAge.ToList(i).AgeInMonths / 12)
            Me.SelectedContacts.GrowthStatistics10Percent.Add(growthStatistic10Percent)

            growthStatistic25Percent.IndependantValue = Convert.ToDouble(heightToAge.ToList(i).AgeInMonths / 12)
            Me.SelectedContacts.GrowthStatistics25Percent.Add(growthStatistic25Percent)

            growthStatistic75Percent.IndependantValue = Convert.ToDouble(heightToAge.ToList(i).AgeInMonths / 12)
            Me.SelectedContacts.GrowthStatistics75Percent.Add(growthStatistic75Percent)

            growthStatistic90Percent.IndependantValue = Convert.ToDouble(heightToAge.ToList(i).AgeInMonths / 12)
            Me.SelectedContacts.GrowthStatistics90Percent.Add(growthStatistic90Percent)

            growthStatistic95Percent.IndependantValue = Convert.ToDouble(heightToAge.ToList(i).AgeInMonths / 12)
            Me.SelectedContacts.GrowthStatistics95Percent.Add(growthStatistic95Percent)
        Next

    End Sub

    Public Sub SetChartWHC()

        ' Uses the same 24-to-60-month inclusive age window as the stature-for-age chart, even
        ' though this chart's x axis is stature rather than age.
        Dim contactItems = Me.Contacts.Where(Function(_i) _i.Contact.AgeAtMeasurementInMonths >= 24 And _i.Contact.AgeAtMeasurementInMonths <= 60).ToList
        Dim chartContact As SelectedContact
        'Weight to Height Child datasource
        For i = 0 To contactItems.Count - 1
            ' As in the stature chart, only standing measurements are plotted.
            If contactItems(i).Contact.IsLengthRecumbent = False Then
                chartContact = New SelectedContact
                If Me.Metric = False Then
                    ' The stored weight is scaled by 0.001 before conversion, so 15000 becomes 15
                    ' and is then passed to KilogramsToPounds. The metric branch applies the same
                    ' 0.001 factor.
                    chartContact.DependantValue = KilogramsToPounds(Convert.ToDouble(DirectCast(contactItems(i).Contact, Tormevo.Model.AnthropometricContact).Weight.Weight) * 0.001)
                    ' The x value comes from Height.TotalCentimeters, not the Height.Length used
                    ' by the stature-for-age chart. It is converted to inches only in the imperial
                    ' branch.
                    chartContact.IndependantValue = CentimetersToInches(Convert.ToDouble(DirectCast(contactItems(i).Contact, Tormevo.Model.AnthropometricContact).Height.TotalCentimeters))
                Else
                    chartContact.DependantValue = Convert.ToDouble(DirectCast(contactItems(i).Contact, Tormevo.Model.AnthropometricContact).Weight.Weight) * 0.001
                    chartContact.IndependantValue = Convert.ToDouble(DirectCast(contactItems(i).Contact, Tormevo.Model.AnthropometricContact).Height.TotalCentimeters)
                End If
                ' The tooltip shows the weight-for-stature percentile, not the stature-for-age
                ' one.
                chartContact.ToolTip = contactItems(i).Contact.WeightToStaturePercentile & "%"
                Me.SelectedContacts.Contacts.Add(chartContact)
            End If
        Next

        ' Reference rows must match the child's gender and have a length of at least 60 cm. There
        ' is no upper length bound and no age filter. Descending order puts the longest length at
        ' index 0.
        Dim weightToHeights = From i In Me.Statistics.WeightToStatureStatistics
                              Where i.Gender = Me.Child.Gender And i.LengthInCms >= 60
                              Order By i.LengthInCms Descending
                              Select i.LengthInCms, i.M, i.C5, i.C10, i.C25, i.C75, i.C90, i.C95

        ' Count and ToList(i) re-run the query on each access, just as in the stature chart.
        For i = 0 To weightToHeights.Count - 1

            Dim growthStatisticMean = New GrowthStatistic
            Dim growthStatistic5Percent = New GrowthStatistic
            Dim growthStatistic10Percent = New GrowthStatistic
            Dim growthStatistic25Percent = New GrowthStatistic
            Dim growthStatistic75Percent = New GrowthStatistic
            Dim growthStatistic90Percent = New GrowthStatistic
            Dim growthStatistic95Percent = New GrowthStatistic

            ' The label goes only on the row with the largest length, which is the right-hand end
            ' of each curve.
            If i = 0 Then
                growthStatisticMean.ShowLabel = Windows.Visibility.Visible
                growthStatistic5Percent.ShowLabel = Windows.Visibility.Visible
                growthStatistic10Percent.ShowLabel = Windows.Visibility.Visible
                growthStatistic25Percent.ShowLabel = Windows.Visibility.Visible
                growthStatistic75Percent.ShowLabel = Windows.Visibility.Visible
                growthStatistic90Percent.ShowLabel = Windows.Visibility.Visible
                growthStatistic95Percent.ShowLabel = Windows.Visibility.Visible
            End If

            ' In the imperial branch both axes are converted. Reference M and percentile weights
            ' go straight into KilogramsToPounds without the 0.001 factor applied to measured
            ' weights. Lengths go through CentimetersToInches.
            If Me.Metric = False Then
                growthStatisticMean.DependantValue = KilogramsToPounds(Convert.ToDouble(weightToHeights.ToList(i).M))
                growthStatistic5Percent.DependantValue = KilogramsToPounds(Convert.ToDouble(weightToHeights.ToList(i).C5))
                growthStatistic10Percent.DependantValue = KilogramsToPounds(Convert.ToDouble(weightToHeights.ToList(i).C10))
                growthStatistic25Percent.DependantValue = KilogramsToPounds(Convert.ToDouble(weightToHeights.ToList(i).C25))
                growthStatistic75Percent.DependantValue = KilogramsToPounds(Convert.ToDouble(weightToHeights.ToList(i).C75))
                growthStatistic90Percent.DependantValue = KilogramsToPounds(Convert.ToDouble(weightToHeights.ToList(i).C90))
                growthStatistic95Percent.DependantValue = KilogramsToPounds(Convert.ToDouble(weightToHeights.ToList(i).C95))

                growthStatisticMean.IndependantValue = CentimetersToInches(Convert.ToDouble(weightToHeights.ToList(i).LengthInCms))
                growthStatistic5Percent.IndependantValue = CentimetersToInches(Convert.ToDouble(weightToHeights.ToList(i).LengthInCms))
                growthStatistic10Percent.IndependantValue = CentimetersToInches(Convert.ToDouble(weightToHeights.ToList(i).LengthInCms))
                growthStatistic25Percent.IndependantValue = CentimetersToInches(Convert.ToDouble(weightToHeights.ToList(i).LengthInCms))
                growthStatistic75Percent.IndependantValue = CentimetersToInches(Convert.ToDouble(weightToHeights.ToList(i).LengthInCms))
                growthStatistic90Percent.IndependantValue = CentimetersToInches(Convert.ToDouble(weightToHeights.ToList(i).LengthInCms))
                growthStatistic95Percent.IndependantValue = CentimetersToInches(Convert.ToDouble(weightToHeights.ToList(i).LengthInCms))
            Else
                ' In the metric branch the reference weights and lengths are plotted exactly as
                ' stored.
                growthStatisticMean.DependantValue = Convert.ToDouble(weightToHeights.ToList(i).M)
                growthStatistic5Percent.DependantValue = Convert.ToDouble(weightToHeights.ToList(i).C5)
                growthStatistic10Percent.DependantValue = Convert.ToDouble(weightToHeights.ToList(i).C10)
                growthStatistic25Percent.DependantValue = Convert.ToDouble(weightToHeights.ToList(i).C25)
                growthStatistic75Percent.DependantValue = Convert.ToDouble(weightToHeights.ToList(i).C75)
                growthStatistic90Percent.DependantValue = Convert.ToDouble(weightToHeights.ToList(i).C90)
                growthStatistic95Percent.DependantValue = Convert.ToDouble(weightToHeights.ToList(i).C95)

                growthStatisticMean.IndependantValue = Convert.ToDouble(weightToHeights.ToList(i).LengthInCms)
                growthStatistic5Percent.IndependantValue = Convert.ToDouble(weightToHeights.ToList(i).LengthInCms)
                growthStatistic10Percent.IndependantValue = Convert.ToDouble(weightToHeights.ToList(i).LengthInCms)
                growthStatistic25Percent.IndependantValue = Convert.ToDouble(weightToHeights.ToList(i).LengthInCms)
                growthStatistic75Percent.IndependantValue = Convert.ToDouble(weightToHeights.ToList(i).LengthInCms)
                growthStatistic90Percent.IndependantValue = Convert.ToDouble(weightToHeights.ToList(i).LengthInCms)
                growthStatistic95Percent.IndependantValue = Convert.ToDouble(weightToHeights.ToList(i).LengthInCms)
            End If

            ' Each point is added to the collection of its own curve. Within every collection,
            ' rows keep the descending length order produced by the query.
            Me.SelectedContacts.GrowthStatisticsMean.Add(growthStatisticMean)

            Me.SelectedContacts.GrowthStatistics5Percent.Add(growthStatistic5Percent)

            Me.SelectedContacts.GrowthStatistics10Percent.Add(growthStatistic10Percent)

            Me.SelectedContacts.GrowthStatistics25Percent.Add(growthStatistic25Percent)

            Me.SelectedContacts.GrowthStatistics75Percent.Add(growthStatistic75Percent)

            Me.SelectedContacts.GrowthStatistics90Percent.Add(growthStatistic90Percent)

            Me.SelectedContacts.GrowthStatistics95Percent.Add(growthStatistic95Percent)
        Next

    End Sub

End Class
