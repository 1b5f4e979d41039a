Namespace Tormevo.Model
    ''' <summary>
    ''' Local agency monitoring: the clinics' monitoring visits and the functional areas (with their
    ''' task lists) a visit reviews.
    ''' </summary>
    Public Class LocalAgencyMonitoring

        ''' <summary>The clinic's monitoring records, oldest first.</summary>
        Public Shared Function GetClinicMonitoringByClinicID(ClinicID As Integer) As List(Of ClinicMonitoring)
            Return DataServicesFactory.GetCommonDataservice().GetClinicMonitoringsByClinicID(ClinicID)
        End Function

        ''' <summary>The local agency's monitoring records, oldest first.</summary>
        Public Shared Function GetClinicMonitoringByLocalAgencyID(LocalAgencyID As Integer) As List(Of ClinicMonitoring)
            Return DataServicesFactory.GetCommonDataservice().GetClinicMonitoringsByLocalAgencyID(LocalAgencyID)
        End Function

        Public Shared Function GetAllMonitoringFunctionalAreas() As List(Of MonitoringFunctionalArea)
            Return DataServicesFactory.GetCommonDataservice().GetAllMonitoringFunctionalAreas()
        End Function

        ''' <summary>Stores the functional area with its task list (replacing the list it had); returns the area's ID.</summary>
        Public Shared Function AddOrUpdateMonitoringFunctionalArea(Area As MonitoringFunctionalArea, Tasks As List(Of ClinicMonitoringTask)) As Integer
            Return DataServicesFactory.GetCommonDataservice().SaveMonitoringFunctionalArea(Area, Tasks)
        End Function

        Public Shared Function GetClinicTaskListByFunctionalArea(MonitoringFunctionalAreaID As Integer) As List(Of ClinicMonitoringTask)
            Return DataServicesFactory.GetCommonDataservice().GetClinicMonitoringTasksByFunctionalArea(MonitoringFunctionalAreaID)
        End Function

        ''' <summary>Removes the functional area and its task list; False when there was none.</summary>
        Public Shared Function RemoveMonitoringFunctionalArea(ID As Integer) As Boolean
            Return DataServicesFactory.GetCommonDataservice().DeleteMonitoringFunctionalArea(ID)
        End Function

        Public Shared Function RemoveClinicTaskList(ID As Integer) As Boolean
            Return DataServicesFactory.GetCommonDataservice().DeleteClinicMonitoringTask(ID)
        End Function

        ''' <summary>Stores the clinic's monitoring record (schedule, dates, on-site or self monitoring); returns its ID.</summary>
        Public Shared Function AddOrUpdateClinicMonitoring(Monitoring As ClinicMonitoring) As Integer
            Return DataServicesFactory.GetCommonDataservice().SaveClinicMonitoring(Monitoring)
        End Function

    End Class
End Namespace
