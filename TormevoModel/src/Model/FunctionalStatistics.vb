Namespace Tormevo.Model

    ''' <summary>
    ''' Functional statistics: result passed between the view models and the data services.
    ''' </summary>
    Public Class FunctionalStatistics

        Public Property AggregateTime As Integer
        Public Property AverageFunctionTime As Double?
        Public Property FunctionFrequency As String
        Public Property FunctionName As String

        ''' <summary>
        ''' Each function performed at the clinic (every clinic of the local agency when no clinic
        ''' is given) on the selected day, or else from StartDate to EndDate: how often, and how
        ''' long in minutes in all and on average.
        ''' </summary>
        Public Function GetAggregateRecordsForAllFunctions(SelectedDate As Date?, StartDate As Date?, EndDate As Date?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of FunctionalStatistics)
            Dim fromDate As Date? = If(SelectedDate, StartDate)
            Dim toDate As Date? = If(SelectedDate, EndDate)
            Return DataServicesFactory.GetAppointmentDataService().GetFunctionalStatistics(fromDate, toDate, LocalAgencyID, ClinicID)
        End Function

    End Class

End Namespace
