Namespace Tormevo.Model

    ''' <summary>
    ''' Care plan statement record, as the view models read it.
    ''' </summary>
    Public Class CarePlanStatement
        Inherits ModelBase

    End Class

End Namespace
