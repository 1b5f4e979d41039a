''' <summary>
''' Hands out the staff event calendar's task contexts: the options of each task come from the
''' staff event calendar's task options dictionary in the views.
''' </summary>
Public NotInheritable Class StaffEventCalendarTaskManager

    Private Shared ReadOnly m_OptionsResourceDictionaryURI As New Uri("/Tormevo.Clinic.View;component/Resources/Styles/StaffEventCalendarTaskContextOptions.xaml", UriKind.Relative)

    Private Sub New()
    End Sub

    Public Shared Function GetTaskContext(TaskNameKey As CalendarOptions.CalendarTaskContexts) As StaffEventCalendarTaskContext
        Return CalendarTaskEngine.GetTaskContext(Of StaffEventCalendarTaskContext)(TaskNameKey, m_OptionsResourceDictionaryURI)
    End Function

End Class
