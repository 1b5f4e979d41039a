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

        ''' <summary>The stored owners of that first and last name, each with the vendor that lists it.</summary>
        Public Shared Function FindDuplicates(FirstName As String, LastName As String) As List(Of DuplicateOwner)
            Return DataServicesFactory.GetVendorDataservice().FindDuplicateOwners(FirstName, LastName)
        End Function

        ''' <summary>The owner of that ID; Nothing when there is none.</summary>
        Public Shared Function GetOwner(ID As Integer) As VendorOwner
            Return DataServicesFactory.GetVendorDataservice().GetVendorOwner(ID)
        End Function
    End Class
End Namespace
