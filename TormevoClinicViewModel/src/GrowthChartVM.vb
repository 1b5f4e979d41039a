Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Common.WebServices
Imports Tormevo.Model
Imports Tormevo.Proxies.TormevoProxyService
Imports Tormevo.Proxies.TormevoProxyService.TormevoProxyClient
Imports Tormevo.ViewModel

Partial Public Class GrowthChartVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Rebuilds AvailableCharts and SelectedChart from the child's current age in months, the
    ''' measurement age of the second-to-last contact, whether any contact was measured
    ''' standing, and the View2to20GrowthCharts setting. It then resets the chart titles and
    ''' axes and refreshes the grid and chart.
    ''' </summary>
    Public Sub SetAvalibleChildChartListOld()
        'Change the List of available charts depending on the age of the child.
        Dim Age As New Age(Child.DateOfBirth, TormevoDate.Today.Date)
        ' Age is taken against today, not the latest contact, and counts whole months. For
        ' example, a child of 23.9 months gives 23 and falls into the under-24 branch.
        Dim Months As Integer = Age.AgeInMonths
        Dim ToIndex As Integer

        If Months < 24 Then
            'There is only one chart for ages 0 - 23.9 mo.
            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "WO").ToList
            ' Index 0 needs at least one "IN" or "WO" chart type configured.
            SelectedChart = AvailableCharts(0)
        ElseIf Months >= 24 And Months < 36 Then
            'There are three charts for ages 24 - 35.9 mo.
            'only reason there are two charts for the same infant is due to Lengthed verses measured differences.
            'If contact 3 is measured then show Chart 2-20 as default.
            'other wise show weights for age 0-36.
            'find out if contact 3 was measured and set that as a flag.
            Dim Meas3 As Boolean = False

            ' Meas3 turns True on the first contact not measured lying down, and the loop
            ' stops there. With no contacts it stays False.
            For Each Contact In Contacts
                'this is upto 3 yrs.
                If Contact.Contact.IsLengthRecumbent = False Then
                    Meas3 = True
                    Exit For
                End If
            Next

            'Get last contact age.
            ToIndex = Contacts.Count - 2
            ' With zero or one contact ToIndex is below zero, so the 2-20 logic below is used
            ' instead of a contact age.
            If ToIndex > -1 Then

                ' ToIndex is Contacts.Count - 2, the second-to-last entry. For example, five
                ' contacts give index 3.
                If Contacts(ToIndex).Contact.AgeAtMeasurementInMonths < 24 Then
                    'Less than 2 Years, look at contact.
                    If SystemConfiguration.Current.View2to20GrowthCharts = True Then
                        If Meas3 = True Then
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "WO" _
                                Or _Item.TargetCode = "C2").ToList
                            ' Where keeps the order of GrowthChartTypes, so index 4 is the
                            ' fifth matching type. The filtered list must hold at least five
                            ' entries.
                            SelectedChart = AvailableCharts(4)
                        Else
                            ' When no contact was measured standing, only the infant charts
                            ' are offered, whatever the setting.
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "WO").ToList
                            SelectedChart = AvailableCharts(0)
                        End If
                    Else
                        'are there 3 charts in the configuration list for infants.
                        If Meas3 = True Then
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "WO" _
                               Or _Item.TargetCode = "CH").ToList
                            SelectedChart = AvailableCharts(4)
                        Else
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "WO").ToList
                            SelectedChart = AvailableCharts(0)
                        End If
                    End If
                Else
                    'Is greather than 2 years old measured. or lengthed.
                    'if its lengthed does it be used below?

                    'Always Use the look up for 2-20 years.

                    If SystemConfiguration.Current.View2to20GrowthCharts = True Then
                        ' The setting only swaps which 2-20 code is added: "C2" when on, "CH"
                        ' when off. The index used is the same either way.
                        If Meas3 = True Then
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "C2").ToList
                            SelectedChart = AvailableCharts(4)
                        Else
                            ' With Meas3 False only "IN" types are listed, so at least one
                            ' must be configured for index 0.
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN").ToList
                            SelectedChart = AvailableCharts(0)
                        End If
                    Else
                        If Meas3 = True Then
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "CH").ToList
                            SelectedChart = AvailableCharts(4)
                        Else
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN").ToList
                            SelectedChart = AvailableCharts(0)
                        End If
                    End If
                End If
            Else
                'Is greather than 2 years old measured. or lengthed.
                'if its lengthed does it be used below?

                'Always Use the lookup for 2-20 years.

                If SystemConfiguration.Current.View2to20GrowthCharts = True Then
                    'Are there 3 chart configured for 2 - 20
                    If Meas3 = True Then
                        AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "C2").ToList
                        SelectedChart = AvailableCharts(4)
                    Else
                        AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN").ToList
                        SelectedChart = AvailableCharts(0)
                    End If
                Else
                    If Meas3 = True Then
                        AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "CH").ToList
                        SelectedChart = AvailableCharts(4)
                    Else
                        AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN").ToList
                        SelectedChart = AvailableCharts(0)
                    End If

                End If
            End If
        Else
            'are ages over 3 yrs 
            'If contact 3 is age > 3 then the chart needs to be 2-20.

            'Get last contact age.
            ToIndex = Contacts.Count - 2
            If ToIndex > -1 Then

                ' This test checks the contact age against 36 months first. Only then does it
                ' split at 24 months, so a contact at 24-35 months gets the "IN" plus 2-20
                ' list.
                If Contacts(ToIndex).Contact.AgeAtMeasurementInMonths < 36 Then
                    If Contacts(ToIndex).Contact.AgeAtMeasurementInMonths < 24 Then
                        'there are three charts if is less than 24 months at last contact.
                        If SystemConfiguration.Current.View2to20GrowthCharts = True Then
                            ' The "WO" types are only added when the setting is on. With it
                            ' off, this gives the same list as the 24-35 month case.
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "WO" _
                                Or _Item.TargetCode = "C2").ToList
                            SelectedChart = AvailableCharts(4)
                        Else
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "CH").ToList
                            SelectedChart = AvailableCharts(4)
                        End If
                    Else
                        'Always Use the look up for 2-20 years.

                        If SystemConfiguration.Current.View2to20GrowthCharts = True Then
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "C2").ToList
                            SelectedChart = AvailableCharts(4)
                        Else
                            AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "IN" Or _Item.TargetCode = "CH").ToList
                            SelectedChart = AvailableCharts(4)
                        End If
                    End If

                Else
                    'there is one chart after contact3 is > 3 yrs. age 0-36 , ...
                    'But if 2-20 Years Is turned On only show 2-20 chart for age 36 mo and newer.
                    If SystemConfiguration.Current.View2to20GrowthCharts = True Then
                        ' At 36 months or more at that contact, only 2-20 types are listed and
                        ' the infant charts drop out.
                        AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "C2").ToList
                        SelectedChart = AvailableCharts(0)
                    Else
                        AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "CH").ToList
                        SelectedChart = AvailableCharts(0)
                    End If
                End If
            Else
                'there is one chart after contact3 is > 3 yrs. age 0-36 , ...
                'But if 2-20 Years Is turned On only show 2-20 chart for age 36 mo and newer.
                If SystemConfiguration.Current.View2to20GrowthCharts = True Then
                    AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "C2").ToList
                    SelectedChart = AvailableCharts(0)
                Else
                    AvailableCharts = ConfigurationVM.GrowthChartTypes.Where(Function(_Item) _Item.TargetCode = "CH").ToList
                    SelectedChart = AvailableCharts(0)
                End If
            End If
        End If

        'Chart retains what was last set ie Weight of Boy
        SelectedContacts = New SelectedContacts
        ' A new SelectedContacts is built each time, so no axis values carry over from the
        ' earlier chart. Every field is copied from SelectedChart, which every branch above
        ' sets.
        With SelectedContacts
            .ChartTitle = SelectedChart.Name
            .XTitle = SelectedChart.XTitle
            .XMin = SelectedChart.XMin
            .XMax = SelectedChart.XMax
            .XInterval = SelectedChart.XInterval
            .XMeasurement = SelectedChart.XMeasurement
            .YTitle = SelectedChart.YTitle
            .YMin = SelectedChart.YMin
            .YMax = SelectedChart.YMax
            .YInterval = SelectedChart.YInterval
            .YMeasurement = SelectedChart.YMeasurement
        End With

        ' This is raised after the With block, so bound views read the filled-in titles and
        ' axes.
        RaisePropertyChanged("SelectedContacts")
        ' The grid and chart refresh last, so they use the new SelectedChart and
        ' SelectedContacts.
        SetChildGridItems() 'Show the data in the grid
        SetChart()
    End Sub

End Class
