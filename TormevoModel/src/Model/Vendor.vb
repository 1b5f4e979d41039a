Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor record, as the view models read it.
    ''' </summary>
    Public Class Vendor
        Inherits ModelBase

        Public Property CurrentVendorAuthorization As VendorAuthorization
        Public Property WicId As String
        Public Property Name As String
        Public Property Communication As String
        Public Property ReauthorizationVendorAuthorization As VendorAuthorization
        Public Property ApplicationId As Integer
        Public Property CurrentPhysicalAddress As Address
        Public Property VendorContactPersons As List(Of VendorContactPerson)
        Public Property VendorSNAPId As Integer
        Public Property LocalAgencyID As Integer
        Public Property IsReAuthorizing As Boolean
        Public Property IsCorporate As Boolean
        Public Property DuplicateSNAPIDCheck As String
        Public Property Confirmation As String
        Public Property MailingAddress As Address
        Public Property DoNotContact As String
        Public Property VendorParent As VendorParent
        Public Property CommentThreadID As Integer?
        Public Property IsHighRisk As Boolean
        Public Property CurrentVendorOperation As VendorOperation
        Public Property VendorStoreType As Lookup.VendorStoreType
        Public Property StoreTypeId As Integer
        Public Property OwnershipTypeId As Integer
    End Class
End Namespace
