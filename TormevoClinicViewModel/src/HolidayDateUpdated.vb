''' <summary>
''' Published by the clinic holiday row when its date changes (payload: the new Date?, or Nothing
''' when cleared); ConfigurationSettings subscribes to refresh its holiday lists.
''' </summary>
Partial Public Class ClinicDefaultSettings
    Public Class HolidayDateUpdated
        Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Object)
    End Class
End Class
