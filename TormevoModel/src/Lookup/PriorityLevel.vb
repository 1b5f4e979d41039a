Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Priority Level lookup value, as the view models read it.
    ''' </summary>
    Public Class PriorityLevel
        Inherits LookupBase

        Public Property Priority As Integer
    End Class
End Namespace
