Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Representative record, as the view models read it.
    ''' </summary>
    Public Class VendorRepresentative
        Inherits ModelBase

        Public Property Phone As Phone
        Public Property Address As Address
        Public Property EmailAddress As String
        Public Property Title As String
        Public Property LastName As String
        Public Property FirstName As String
        Public Property VendorToVendorRepresentatives As List(Of VendorToVendorRepresentative)

        ''' <summary>Stores the representative (a new one when ID is 0) and keeps the ID it was stored under.</summary>
        Public Shared Function Save(Representative As VendorRepresentative) As Integer
            Representative.ID = DataServicesFactory.GetVendorDataservice().SaveVendorRepresentative(Representative)
            Return Representative.ID
        End Function
    End Class
End Namespace
