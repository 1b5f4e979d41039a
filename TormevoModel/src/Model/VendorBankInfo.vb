Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Bank Info record, as the view models read it.
    ''' </summary>
    Public Class VendorBankInfo
        Inherits ModelBase

        Public Property BankName As String
        Public Property BankAccountNumber As String
        Public Property BankRoutingNumber As Integer
        Public Property VendorID As Integer
    End Class
End Namespace
