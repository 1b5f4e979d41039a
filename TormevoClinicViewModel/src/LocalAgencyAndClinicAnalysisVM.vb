' Builds monthly no-show rate chart series for a date range and publishes them to the bound report
' collection. NoShowRates first fills the month titles and resets the y-axis settings. It then
' always adds a state agency average series, followed by the series for the current scope. Under
' state scope that is one combined series for the chosen clinics, under local scope one series per
' local agency, and otherwise one series per clinic. Each series uses the same per-month
' calculation, and the y-axis maximum rises whenever a point goes above it.
Imports Tormevo.Model
Imports Shell.ShellHelper


Partial Public Class LocalAgencyAndClinicAnalysisVM
    Inherits ViewModelBase

#Region "Members"

    ''' <summary>
    ''' One MM/yyyy label per month of the last report, rebuilt on every NoShowRates call and
    ''' announced through the TitleList property.
    ''' </summary>
    Private m_titleList As List(Of String)

    Private m_XAxisLabel As String
    ''' <summary>The x-axis label of the monthly charts.</summary>
    Private Const cmdMonthsLabel As String = "Months"
    ''' <summary>
    ''' NoShowRates resets the y-axis range to 0–100 on every call and only raises the maximum, when
    ''' a monthly percentage exceeds it.
    ''' </summary>
    Private m_YAxisLabel As String
    Private m_YAxisMinimum As Double
    Private m_YAxisMaximum As Double

#End Region

#Region "Methods"

    ''' <summary>
    ''' StateScope is tested before LocalScope, so the state branch wins if both are set.
    ''' LocalAgencies is read only under local scope, and Clinics only under state scope or the
    ''' default branch.
    ''' </summary>
    Public Sub NoShowRates(StartDate As Date, EndDate As Date, LocalAgencies As IEnumerable(Of SelectItem), Clinics As IEnumerable(Of SelectItem))
        Dim clinicListID As New List(Of Integer)

        ' DateDiff counts month boundaries crossed, not whole months. For example, 15 Jan to 3 Mar
        ' gives 2, so the inclusive loops below cover three months: Jan, Feb and Mar.
        Dim monthsPeriod As Long = DateDiff(DateInterval.Month, StartDate, EndDate)
        Dim LoopDate As Date = StartDate
        Dim results As New ReportResults()

        m_titleList = New List(Of String)

        ' The bound is inclusive, so one label is added per month. If EndDate is before StartDate,
        ' monthsPeriod is negative and no titles or points are produced.
        For i As Long = 0 To monthsPeriod
            m_titleList.Add(LoopDate.ToString("MM/yyyy"))
            LoopDate = LoopDate.AddMonths(1)
        Next

        ' The notification is raised by hand because the backing field was replaced directly
        ' rather than through a property setter.
        RaisePropertyChanged("TitleList")


        'Chart Params
        m_XAxisLabel = "Months"
        m_YAxisLabel = "No-Show Percentage"
        m_YAxisMinimum = 0
        m_YAxisMaximum = 100
        ' This is a composite format string, so a plotted value of 15 is shown as "15%".
        YAxisFormat = "{0}%"

        ' A fresh collection on each call drops every series from an earlier run. Every series is
        ' then added to it through Shell.UIDispatcher.
        ReportDataSet = New ObservableCollection(Of ReportResults)()

        LoopDate = StartDate
        Dim TempDate As Date = StartDate
        Dim ResultData As New List(Of ChartData)


        'GET THE STATE WIDE AVERAGE
        clinicListID = GetAllClinicIDsUnderStateAgency()
        ' Location doubles as the series name stamped on every ChartData point of this series.
        results.Location = AppUser.SelectedStateAgency.StateAgencyName & " Average"

        For counter As Long = 0 To monthsPeriod
            ' TempDate is the last day of the one-month window that starts at LoopDate, for
            ' example 15 Jan to 14 Feb. AddMonths clamps to month end, so a 31 Jan start moves to
            ' 28 or 29 Feb, and later windows start on that day.
            TempDate = LoopDate.AddMonths(1).AddDays(-1)

            ' RateMax starts at 0, not Nothing, so a month with no qualifying appointments plots
            ' as 0.
            Dim RateMax As Decimal? = 0
            Dim numAppointmentDenominator As Integer? = 0
            Dim numAppointmentNumerator As Integer? = 0

            Dim appCountsList = LocalAgency.GetAppointmentsCountByCustomDateRange(LoopDate, TempDate, clinicListID)
            ' Each tuple's Item1 is compared with an appointment purpose and Item3 is summed as
            ' its count. An empty list sums to 0.
            numAppointmentDenominator = (From _Appointment In appCountsList
                                         Where _Appointment.Item1 = LocalAgency.AppointmentPurposes.CancelNoShow
                                         Select _Appointment.Item3).ToList().Sum()
            ' The rate divides the CancelNoShow count by the total of the CancelNoShow, Medical and
            ' Appointment counts, whatever the variable names say.
            numAppointmentNumerator = (From _Appointment In appCountsList
                                       Where _Appointment.Item1 = LocalAgency.AppointmentPurposes.CancelNoShow _
                                   Or _Appointment.Item1 = LocalAgency.AppointmentPurposes.Medical _
                                   Or _Appointment.Item1 = LocalAgency.AppointmentPurposes.Appointment
                                       Select _Appointment.Item3).ToList().Sum()


            ' This guards the division. Example: CancelNoShow 3, Medical 5 and Appointment 12 give
            ' 3 / 20 = 0.15, which is plotted as 15. Decimal.Round uses banker's rounding, so
            ' 0.125 becomes 0.12.
            If numAppointmentNumerator <> 0 Then
                'this is how we work out the Monthly Rate.

                RateMax = Decimal.Round(
                    (CDec(numAppointmentDenominator) / numAppointmentNumerator.Value),
                    2)

            End If

            ' The rounded fraction is scaled to a percentage, and the point is labelled with the
            ' month in MM/yyyy format.
            ResultData.Add(New ChartData(IIf(RateMax.HasValue, RateMax.Value * 100, 0), LoopDate.ToString("MM/yyyy"), results.Location))

            ' The shared maximum is only ever raised, so one high month from any series stretches
            ' the axis for all of them.
            If RateMax.HasValue AndAlso CDbl(RateMax.Value * 100) > m_YAxisMaximum Then
                m_YAxisMaximum = CDbl(RateMax.Value * 100)
            End If


            'Set Date Parts for Next Loop
            LoopDate = LoopDate.AddMonths(1)

        Next
        ' The list is attached only after the month loop ends, so each series carries exactly
        ' monthsPeriod + 1 points.
        results.ResultSet = ResultData
        ' The lambda captures the variable results itself, not a copy of it. This relies on Invoke
        ' having run the add before results is reassigned for the next series.
        Shell.UIDispatcher.Invoke(Sub() ReportDataSet.Add(results))

        'Set Chart Colors
        ChooseColor()

        ' The list is emptied rather than replaced because the state-scope branch refills this
        ' same list from Clinics.
        clinicListID.Clear()



        'GET THE CLINIC OR LOCAL AGENCY AVERAGE
        If StateScope Then
            'GET THE CLINIC AVERAGE
            LoopDate = StartDate
            TempDate = StartDate


            ResultData = New List(Of ChartData)

            ' All selected clinics are pooled into a single ID list, so this branch yields one
            ' combined series rather than one per clinic.
            For Each c As SelectItem In Clinics
                clinicListID.Add(c.ID)
            Next

            results = New ReportResults()
            ' The plain state agency name, without " Average", separates this series from the
            ' first one.
            results.Location = AppUser.SelectedStateAgency.StateAgencyName


            For counter As Long = 0 To monthsPeriod
                TempDate = LoopDate.AddMonths(1).AddDays(-1)

                Dim RateMax As Decimal? = 0
                Dim numAppointmentDenominator As Integer? = 0
                Dim numAppointmentNumerator As Integer? = 0


                Dim appCountsList = LocalAgency.GetAppointmentsCountByCustomDateRange(LoopDate, TempDate, clinicListID)
                numAppointmentDenominator = (From _Appointment In appCountsList
                                             Where _Appointment.Item1 = LocalAgency.AppointmentPurposes.CancelNoShow
                                             Select _Appointment.Item3).ToList().Sum()
                numAppointmentNumerator = (From _Appointment In appCountsList
                                           Where _Appointment.Item1 = LocalAgency.AppointmentPurposes.CancelNoShow _
                                       Or _Appointment.Item1 = LocalAgency.AppointmentPurposes.Medical _
                                       Or _Appointment.Item1 = LocalAgency.AppointmentPurposes.Appointment
                                           Select _Appointment.Item3).ToList().Sum()

                If numAppointmentNumerator <> 0 Then
                    'this is how we work out the Monthly Rate.

                    RateMax = Decimal.Round(
                        (CDec(numAppointmentDenominator) / numAppointmentNumerator.Value),
                        2)

                End If
                ResultData.Add(New ChartData(IIf(RateMax.HasValue, RateMax.Value * 100, 0), LoopDate.ToString("MM/yyyy"), results.Location))

                If RateMax.HasValue AndAlso CDbl(RateMax.Value * 100) > m_YAxisMaximum Then
                    m_YAxisMaximum = CDbl(RateMax.Value * 100)
                End If


                'Set Date Parts for Next Loop
                LoopDate = LoopDate.AddMonths(1)
            Next

            results.ResultSet = ResultData
            Shell.UIDispatcher.Invoke(Sub() ReportDataSet.Add(results))
            'Set Chart Colors
            ChooseColor()

        ElseIf LocalScope = True Then


            ' Each local agency gets its own series, built from every clinic under that agency.
            For Each s As SelectItem In LocalAgencies
                LoopDate = StartDate
                TempDate = StartDate

                ' Fresh result objects are needed per agency because the earlier ones are already
                ' held by ReportDataSet.
                ResultData = New List(Of ChartData)
                results = New ReportResults()
                'Get All Clinics Under Selected llocal Agency
                clinicListID = GetClinicIDsForLocalAgencyID(s.ID)
                'Set Result Location as Local Agency 
                results.Location = s.Name
                'Get the Appointments by Clinic For Each Month Interval
                For counter As Long = 0 To monthsPeriod
                    TempDate = LoopDate.AddMonths(1).AddDays(-1)

                    Dim RateMax As Decimal? = 0
                    Dim numAppointmentDenominator As Integer? = 0
                    Dim numAppointmentNumerator As Integer? = 0

                    Dim appCountsList = LocalAgency.GetAppointmentsCountByCustomDateRange(LoopDate, TempDate, clinicListID)
                    numAppointmentDenominator = (From _Appointment In appCountsList
                                                 Where _Appointment.Item1 = LocalAgency.AppointmentPurposes.CancelNoShow
                                                 Select _Appointment.Item3).ToList().Sum()
                    numAppointmentNumerator = (From _Appointment In appCountsList
                                               Where _Appointment.Item1 = LocalAgency.AppointmentPurposes.CancelNoShow _
                                           Or _Appointment.Item1 = LocalAgency.AppointmentPurposes.Medical _
                                           Or _Appointment.Item1 = LocalAgency.AppointmentPurposes.Appointment
                                               Select _Appointment.Item3).ToList().Sum()

                    If numAppointmentNumerator <> 0 Then
                        'this is how we work out the Monthly Rate.

                        RateMax = Decimal.Round(
                            (CDec(numAppointmentDenominator) / numAppointmentNumerator.Value),
                            2)

                    End If

                    ResultData.Add(New ChartData(IIf(RateMax.HasValue, RateMax.Value * 100, 0), LoopDate.ToString("MM/yyyy"), results.Location))

                    If RateMax.HasValue AndAlso CDbl(RateMax.Value * 100) > m_YAxisMaximum Then
                        m_YAxisMaximum = CDbl(RateMax.Value * 100)
                    End If


                    'Set Date Parts for Next Loop
                    LoopDate = LoopDate.AddMonths(1)
                Next
                results.ResultSet = ResultData
                Shell.UIDispatcher.Invoke(Sub() ReportDataSet.Add(results))
                'Set Chart Colors
                ChooseColor()
            Next

        Else

            ' Each clinic gets its own series.
            For Each c As SelectItem In Clinics
                LoopDate = StartDate
                TempDate = StartDate

                ResultData = New List(Of ChartData)
                results = New ReportResults()
                ' A new list per clinic keeps IDs from earlier clinics out of this clinic's
                ' counts.
                clinicListID = New List(Of Integer)

                clinicListID.Add(c.ID)
                results.Location = c.Name

                For counter As Long = 0 To monthsPeriod
                    TempDate = LoopDate.AddMonths(1).AddDays(-1)

                    Dim RateMax As Decimal? = 0
                    Dim numAppointmentDenominator As Integer? = 0
                    Dim numAppointmentNumerator As Integer? = 0

                    Dim appCountsList = LocalAgency.GetAppointmentsCountByCustomDateRange(LoopDate, TempDate, clinicListID)
                    numAppointmentDenominator = (From _Appointment In appCountsList
                                                 Where _Appointment.Item1 = LocalAgency.AppointmentPurposes.CancelNoShow
                                                 Select _Appointment.Item3).ToList().Sum()
                    numAppointmentNumerator = (From _Appointment In appCountsList
                                               Where _Appointment.Item1 = LocalAgency.AppointmentPurposes.CancelNoShow _
                                           Or _Appointment.Item1 = LocalAgency.AppointmentPurposes.Medical _
                                           Or _Appointment.Item1 = LocalAgency.AppointmentPurposes.Appointment
                                               Select _Appointment.Item3).ToList().Sum()



                    If numAppointmentNumerator <> 0 Then
                        'this is how we work out the Monthly Rate.

                        RateMax = Decimal.Round(
                            (CDec(numAppointmentDenominator) / numAppointmentNumerator.Value),
                            2)

                    End If

                    ' The point is built with the same percentage scaling and MM/yyyy labelling as
                    ' the other branches.
                    ResultData.Add(New ChartData(IIf(RateMax.HasValue, RateMax.Value * 100, 0), LoopDate.ToString("MM/yyyy"), results.Location))

                    If RateMax.HasValue AndAlso CDbl(RateMax.Value * 100) > m_YAxisMaximum Then
                        m_YAxisMaximum = CDbl(RateMax.Value * 100)
                    End If


                    'Set Date Parts for Next Loop
                    LoopDate = LoopDate.AddMonths(1)
                Next
                results.ResultSet = ResultData
                ' ChooseColor, called below, runs once after each series is added here, just as in
                ' the other branches.
                Shell.UIDispatcher.Invoke(Sub() ReportDataSet.Add(results))
                'Set Chart Colors
                ChooseColor()
            Next

        End If

    End Sub

#End Region

End Class
