Namespace Tormevo.Model

    ''' <summary>
    ''' A record of a change sent to CNDS (the participant's ID changed), kept by the family service.
    ''' </summary>
    Public Class CndsTransactionHistory
        Inherits ModelBase

    End Class

End Namespace
