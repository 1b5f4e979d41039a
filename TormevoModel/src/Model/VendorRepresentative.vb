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
    End Class
End Namespace
