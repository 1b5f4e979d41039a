Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Height Weight Deferred Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class HeightWeightDeferredReason
        Inherits LookupBase
    End Class
End Namespace
