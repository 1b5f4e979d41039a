Namespace Tormevo.Model
    ''' <summary>
    ''' Proration Rule record, as the view models read it.
    ''' </summary>
    Public Class ProrationRule
        Public Property ProrationDescription As String
    End Class
End Namespace
