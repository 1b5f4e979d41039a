Namespace Tormevo.Model

    ''' <summary>
    ''' Corporate bank info record, as the view models read it.
    ''' </summary>
    Public Class CorporateBankInfo
        Inherits ModelBase

        Public Property VendorParentID As Integer
        Public Property BankName As String
        Public Property BankRoutingNumber As String
        Public Property BankAccountNumber As String

        Public Shared Sub DeleteCorporateBankInfo(ID As Integer)
            DataServicesFactory.GetVendorDataservice().DeleteCorporateBankInfo(ID)
        End Sub

    End Class

End Namespace
