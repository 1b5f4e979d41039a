Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Owner record, as the view models read it.
    ''' </summary>
    Public Class VendorOwner
        Inherits ModelBase

        Public Property Person As Person
        Public Property Phone As Phone
        Public Property Address As Address
        Public Property PercentOwned As Decimal
        Public Property IsActive As Boolean
        Public Property PersonID As Integer
        Public Property PhoneID As Integer
        Public Property FirstName As String
        Public Property LastName As String
        Public Property EmailAddress As String
        Public Property PhoneNumber As String
        Public Property ResidentialAddress As Address
        Public Property IsCorporate As Boolean
    End Class
End Namespace
