Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Care plan goal outcome lookup item.
    ''' </summary>
    Public Class CarePlanGoalOutcome
        Inherits LookupBase

    End Class

End Namespace
