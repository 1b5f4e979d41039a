Namespace Tormevo.Model

    ''' <summary>
    ''' EBT transaction by vendor search criteria: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class EBTTransactionByVendorSearchCriteria

    End Class

End Namespace
