Namespace Tormevo.Model
    ''' <summary>
    ''' Proration Type record, as the view models read it.
    ''' </summary>
    Public Class ProrationType
        Inherits ModelBase
    End Class
End Namespace
