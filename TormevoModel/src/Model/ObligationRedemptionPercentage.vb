Namespace Tormevo.Model
    ''' <summary>
    ''' Obligation Redemption Percentage record, as the view models read it.
    ''' </summary>
    Public Class ObligationRedemptionPercentage
        Public Property RedemptionPercentage As Decimal
        Public Property FICreationStatus As Lookup.FICreationStatus
    End Class
End Namespace
