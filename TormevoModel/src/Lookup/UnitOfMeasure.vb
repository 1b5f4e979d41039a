Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Unit Of Measure lookup value, as the view models read it.
    ''' </summary>
    Public Class UnitOfMeasure
        Inherits LookupBase
    End Class
End Namespace
