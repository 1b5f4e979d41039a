Namespace Tormevo.Model

    ''' <summary>
    ''' Card deactivation record, as the view models read it.
    ''' </summary>
    Public Class CardDeactivation
        Inherits ModelBase

    End Class

End Namespace
