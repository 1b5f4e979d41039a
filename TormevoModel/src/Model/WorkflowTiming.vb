Namespace Tormevo.Model
    ''' <summary>
    ''' Workflow Timing record, as the view models read it.
    ''' </summary>
    Public Class WorkflowTiming
        Inherits ModelBase

        Public Property DateRange As Date
        Public Property Results As String
        Public Property DateShuffle As Date
        Public Property NavPageName As String
        Public Property NavPageStartDateTime As Date
        Public Property NavPageEndDateTime As Date
        Public Property FunctionExecutionCount As Integer
        Public Property WaitTimeBetweenFunctions As TimeSpan
        ''' <summary>The name of the user who carried out the function.</summary>
        Public Property FunctionExecutedByAppUser As String
        ''' <summary>The appointment the function was carried out for.</summary>
        Public Property AppointmentID As Integer

        ''' <summary>
        ''' The functions carried out for the appointment, in the order they started.
        ''' </summary>
        Public Shared Function GetFamilyWorkFlowByAppointmentID(AppointmentID As Integer) As List(Of WorkflowTiming)
            Return DataServicesFactory.GetAppointmentDataService().GetWorkflowTimingsByAppointmentID(AppointmentID)
        End Function

        ''' <summary>
        ''' The appointment types of every clinic.
        ''' </summary>
        Public Shared Function GetAllAppointmentTypes() As List(Of AppointmentType)
            Return DataServicesFactory.GetAppointmentDataService().GetAllClinicsAppointmentTypes()
        End Function

        ''' <summary>
        ''' One row per appointment of the clinic (of the local agency) with timed functions, on
        ''' SelectedDate or, without it, between StartDate and EndDate: check-in and check-out (the
        ''' first start and last end of its functions), and the service and wait seconds.
        ''' </summary>
        Public Shared Function GetAppointmentsByClinicAgencyDate(SelectedDate As Date?, StartDate As Date?, EndDate As Date?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of WorkFlowReport)
            Return DataServicesFactory.GetAppointmentDataService().GetWorkFlowReportsByClinicAgencyDate(SelectedDate, StartDate, EndDate, LocalAgencyID, ClinicID)
        End Function

    End Class
End Namespace
