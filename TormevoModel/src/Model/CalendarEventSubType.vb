Namespace Tormevo.Model

    ''' <summary>
    ''' Calendar event sub type record, as the view models read it.
    ''' </summary>
    Public Class CalendarEventSubType
        Inherits ModelBase

        Public Property DefaultTime As Date
        Public Property Description As String
        Public Property EventType As Lookup.EventType
        Public Property IncreamentalDuration As String
        Public Property MaximumTime As Date
        Public Property MinimumTime As Date
        Public Property Name As String
        Public Property ShortName As String

    End Class

End Namespace
