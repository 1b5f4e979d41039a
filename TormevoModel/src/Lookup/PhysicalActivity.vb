Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Physical Activity lookup value, as the view models read it.
    ''' </summary>
    Public Class PhysicalActivity
        Inherits LookupBase
    End Class
End Namespace
