Namespace Tormevo.Model

    ''' <summary>
    ''' EBT transaction by vendor search criteria: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class EBTTransactionByVendorSearchCriteria

        Public Property EndDate As Date
        Public Property SortFields As List(Of SortDescription)
        Public Property StartDate As Date
        Public Property StartRow As String
        Public Property TakeRecordCount As Integer
        Public Property VendorID As Integer?

    End Class

End Namespace
