Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' External factor comparison metric lookup item.
    ''' </summary>
    Public Class ExternalFactorComparisonMetric
        Inherits LookupBase

    End Class

End Namespace
