Namespace Tormevo.Model

    Partial Public Class WorkflowTiming

        ''' <summary>
        ''' The averages of the visits (workflow report rows): minutes from check-in to check-out,
        ''' seconds waited and seconds in service.
        ''' </summary>
        Private Shared Function Summarize(Visits As List(Of WorkFlowReport)) As WorkflowStatistics
            Return New WorkflowStatistics With {
                .AverageTotalAppointmentTime = Visits.Average(Function(v) If(v.CheckOutDateTime.HasValue, (v.CheckOutDateTime.Value - v.CheckInDateTime).TotalMinutes, 0)),
                .AverageTotalWaitTime = Visits.Average(Function(v) CDbl(v.TotalWaitTime)),
                .AverageTotalServiceTime = Visits.Average(Function(v) CDbl(v.TotalServiceTime))}
        End Function

        ''' <summary>
        ''' One row per local agency (of those listed) with visits on SelectedDate or, without it,
        ''' between StartDate and EndDate: the averages of its clinics' visits.
        ''' </summary>
        Public Shared Function GetWorkFlowSummaryByLocalAgency(SelectedDate As Date?, StartDate As Date?, EndDate As Date?, LocalAgencyIDs As List(Of Integer)) As List(Of WorkflowStatistics)
            Dim result As New List(Of WorkflowStatistics)
            Dim agencies = LocalAgency.GetAllLocalAgencies()
            For Each agencyID In LocalAgencyIDs
                Dim visits = If(GetAppointmentsByClinicAgencyDate(SelectedDate, StartDate, EndDate, agencyID, Nothing), New List(Of WorkFlowReport))
                If visits.Count = 0 Then Continue For
                Dim row = Summarize(visits)
                row.LocalAgencyID = agencyID
                row.LocalAgencyName = agencies.Where(Function(a) a.ID = agencyID).Select(Function(a) a.LocalAgencyName).FirstOrDefault()
                result.Add(row)
            Next
            Return result
        End Function

        ''' <summary>One row per clinic of the local agency (of those listed) with visits in the dates, as by local agency.</summary>
        Public Shared Function GetWorkFlowSummaryByClinic(SelectedDate As Date?, StartDate As Date?, EndDate As Date?, LocalAgencyID As Integer, ClinicIDs As List(Of Integer)) As List(Of WorkflowStatistics)
            Dim result As New List(Of WorkflowStatistics)
            For Each agencyClinic In Clinic.GetAllClinics(False).Where(Function(c) c.LocalAgencyID = LocalAgencyID AndAlso ClinicIDs.Contains(c.ID))
                Dim visits = If(GetAppointmentsByClinicAgencyDate(SelectedDate, StartDate, EndDate, LocalAgencyID, agencyClinic.ID), New List(Of WorkFlowReport))
                If visits.Count = 0 Then Continue For
                Dim row = Summarize(visits)
                row.LocalAgencyID = LocalAgencyID
                row.ClinicID = agencyClinic.ID
                row.ClinicName = agencyClinic.ClinicName
                result.Add(row)
            Next
            Return result
        End Function

        ''' <summary>One row per appointment type of the clinic's visits in the dates, as by local agency.</summary>
        Public Shared Function GetWorkFlowSummaryByAppointmentTypeAndClinic(SelectedDate As Date?, StartDate As Date?, EndDate As Date?, ClinicID As Integer) As List(Of WorkflowStatistics)
            Dim types = If(GetAllAppointmentTypes(), New List(Of AppointmentType))
            Dim visits = If(GetAppointmentsByClinicAgencyDate(SelectedDate, StartDate, EndDate, Nothing, ClinicID), New List(Of WorkFlowReport))
            Return visits.GroupBy(Function(v) v.AppointmentTypeID).Select(Function(g)
                                                                              Dim row = Summarize(g.ToList())
                                                                              row.ClinicID = ClinicID
                                                                              row.AppointmentTypeName = types.Where(Function(t) t.ID = g.Key).Select(Function(t) t.Name).FirstOrDefault()
                                                                              Return row
                                                                          End Function).ToList()
        End Function

    End Class

End Namespace
