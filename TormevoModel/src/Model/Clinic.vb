Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic record, as the view models read it.
    ''' </summary>
    Public Class Clinic
        Inherits ModelBase

    End Class

End Namespace
