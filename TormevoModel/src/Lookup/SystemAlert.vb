Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' An alert the system raises itself (weight gain, changed data items...): its title and
    ''' text are shown on a family's alert in place of the alert's own.
    ''' </summary>
    Public Class SystemAlert
        Inherits LookupBase

        Public Property Title As String
        Public Property Text As String
    End Class

End Namespace
