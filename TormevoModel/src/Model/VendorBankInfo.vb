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

        ''' <summary>The vendor's bank record; Nothing when it has none yet.</summary>
        Public Shared Function GetVendorBankInfo(VendorID As Integer) As VendorBankInfo
            Return DataServicesFactory.GetVendorDataservice().GetVendorBankInfo(VendorID)
        End Function

        ''' <summary>Saves the record (new when ID is 0); returns its ID.</summary>
        Public Function InsertOrUpdateVendorBankInfo() As Integer
            Return DataServicesFactory.GetVendorDataservice().SaveVendorBankInfo(Me)
        End Function
    End Class
End Namespace
