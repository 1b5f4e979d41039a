Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Contact Person record, as the view models read it.
    ''' </summary>
    Public Class VendorContactPerson
        Inherits ModelBase

        Public Property Person As Person
        Public Property Phone As Phone
        Public Property Title As String
        Public Property IsPrimaryContact As Boolean
        Public Property IsPrimary As Boolean?
        Public Property FirstName As String
        Public Property LastName As String
        Public Property EmailAddress As String
        Public Property CancelButtonPressed As String
        Public Property IsCorporate As Boolean
        Public Property PersonID As Integer
        Public Property PhoneID As Integer
        Public Property VendorID As Integer
        ''' <summary>True until the contact is first saved.</summary>
        Public Property IsNew As Boolean
        ''' <summary>Tells unsaved contacts apart while they have no ID.</summary>
        Public Property TempIDForNew As Guid
        Public Property VendorParentID As Integer?
    End Class
End Namespace
