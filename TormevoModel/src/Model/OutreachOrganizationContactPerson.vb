Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization Contact Person record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationContactPerson
        Inherits ModelBase

        Public Property Phone As Phone
        Public Property Person As Person
        Public Property IsPrimary As Boolean?
        Public Property Title As String
        Public Property PhoneID As Integer
        Public Property PersonID As Integer
        Public Property FirstName As String
        Public Property LastName As String
        Public Property EmailAddress As String
    End Class
End Namespace
