Namespace Tormevo.Model

    ''' <summary>
    ''' Dual participation detail record, as the view models read it.
    ''' </summary>
    Public Class DualParticipationDetail
        Inherits ModelBase

    End Class

End Namespace
