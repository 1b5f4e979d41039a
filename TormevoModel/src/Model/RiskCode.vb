Namespace Tormevo.Model
    ''' <summary>
    ''' Risk Code record, as the view models read it.
    ''' </summary>
    Public Class RiskCode
        Inherits ModelBase
    End Class
End Namespace
