Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Food instrument reconciliation exception lookup item.
    ''' </summary>
    Public Class FIReconciliationException
        Inherits LookupBase

    End Class

End Namespace
