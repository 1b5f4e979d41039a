Namespace Tormevo.Model

    ''' <summary>
    ''' Care plan goal assigned record, as the view models read it.
    ''' </summary>
    Public Class CarePlanGoalAssigned
        Inherits ModelBase

    End Class

End Namespace
