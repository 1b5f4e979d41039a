Namespace Tormevo.Model

    ''' <summary>
    ''' EBT adjust benefits request: the request paired with each response when food benefits are issued or voided on a card.
    ''' </summary>
    Public Class EBTAdjustBenefitsRequest

    End Class

End Namespace
