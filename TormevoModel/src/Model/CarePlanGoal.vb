Namespace Tormevo.Model

    ''' <summary>
    ''' Care plan goal record, as the view models read it.
    ''' </summary>
    Public Class CarePlanGoal
        Inherits ModelBase

    End Class

End Namespace
