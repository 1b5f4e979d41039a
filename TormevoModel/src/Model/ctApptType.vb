Namespace Tormevo.Model
    ''' <summary>
    ''' A telehealth appointment type; an appointment type stores its ID as ctApptTypeID.
    ''' </summary>
    Public Class ctApptType
        Inherits Lookup.LookupBase
    End Class
End Namespace
