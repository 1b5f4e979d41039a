Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Price analysis exception lookup value, as the view models read it (ID and Name).
    ''' </summary>
    Public Class PriceAnalysisException
        Inherits LookupBase
    End Class
End Namespace
