''' <summary>
''' Hands out the clinic calendar's task contexts: the options of each task come from the clinic
''' calendar's task options dictionary in the views, and the context works on the given clinic.
''' </summary>
Public NotInheritable Class ClinicCalendarTaskManager

    Private Shared ReadOnly m_OptionsResourceDictionaryURI As New Uri("/Tormevo.Clinic.View;component/Resources/Styles/ClinicCalendarTaskContextOptions.xaml", UriKind.Relative)

    Private Sub New()
    End Sub

    ''' <summary>The task's context for the clinic; Nothing means the current clinic.</summary>
    Public Shared Function GetTaskContext(TaskNameKey As CalendarOptions.CalendarTaskContexts, Clinic As Model.Clinic) As ClinicCalendarTaskContext
        Dim context As ClinicCalendarTaskContext = CalendarTaskEngine.GetTaskContext(Of ClinicCalendarTaskContext)(TaskNameKey, m_OptionsResourceDictionaryURI)
        context.Clinic = If(Clinic, Model.Clinic.Current)
        Return context
    End Function

End Class
