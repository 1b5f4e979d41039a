Namespace Tormevo.Model
    ''' <summary>
    ''' The state's farmers' market benefit rules for one year: the check denomination and the most a family gets.
    ''' </summary>
    Public Class FarmersMarketStateEligibility
        Inherits ModelBase

        Public Property Year As Integer
        Public Property CheckDenomination As Decimal
        Public Property MaximumFamilyBenefit As Decimal?
    End Class
End Namespace
