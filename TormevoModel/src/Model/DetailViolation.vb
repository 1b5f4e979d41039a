Namespace Tormevo.Model

    ''' <summary>
    ''' Detail violation record, as the view models read it.
    ''' </summary>
    Public Class DetailViolation
        Inherits ModelBase

    End Class

End Namespace
