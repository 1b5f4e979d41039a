Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Special Need lookup value, as the view models read it.
    ''' </summary>
    Public Class SpecialNeed
        Inherits LookupBase
    End Class
End Namespace
