''' <summary>
''' Hands out the vendor training calendar's task contexts: the options of each task come from the
''' vendor calendar's task options dictionary in the views.
''' </summary>
Public NotInheritable Class VendorCalendarTaskManager

    Private Shared ReadOnly m_OptionsResourceDictionaryURI As New Uri("/Tormevo.Clinic.View;component/Resources/Styles/VendorCalendarTaskContextOptions.xaml", UriKind.Relative)

    Private Sub New()
    End Sub

    Public Shared Function GetTaskContext(TaskNameKey As CalendarOptions.CalendarTaskContexts) As VendorCalendarTaskContext
        Return CalendarTaskEngine.GetTaskContext(Of VendorCalendarTaskContext)(TaskNameKey, m_OptionsResourceDictionaryURI)
    End Function

End Class
