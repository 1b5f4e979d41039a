Namespace Tormevo.Model

    ''' <summary>
    ''' Config requirements ebci: data passed between the view models and the data services.
    ''' </summary>
    Public Class ConfigRequirementsEBCI

        Public Property AppPermissionCode As Integer
        Public Property BankProcessingFee As Decimal?
        Public Property CostPerBoxCheckStock As String
        Public Property CostPerEBTCard As Object
        Public Property EBTFeePerHouseholdPerMonth As Integer?
        Public Property MessageBoxVM As String
        Public Property ShowPopup As Boolean

    End Class

End Namespace
