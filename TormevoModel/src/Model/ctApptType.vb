Namespace Tormevo.Model

    ''' <summary>
    ''' Telehealth appointment type (code table row); an appointment type keeps its ID as ctApptTypeID.
    ''' </summary>
    Public Class ctApptType
        Inherits ModelBase

    End Class

End Namespace
