Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Operator lookup value, as the view models read it.
    ''' </summary>
    Public Class [Operator]
        Inherits LookupBase

        Public Property Symbol As String
    End Class
End Namespace
