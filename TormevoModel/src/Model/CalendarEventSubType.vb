Namespace Tormevo.Model

    ''' <summary>
    ''' Calendar event sub type record, as the view models read it.
    ''' </summary>
    Public Class CalendarEventSubType
        Inherits ModelBase

    End Class

End Namespace
