Namespace Tormevo.Model
    ''' <summary>
    ''' The family's name, address and contact details as sent through the portal.
    ''' </summary>
    Public Class TelehealthFamilyDemographic
        Public Property FirstName As String
        Public Property LastName As String
        Public Property MiddleInitial As String
        Public Property StreetAddress1 As String
        Public Property StreetAddress2 As String
        Public Property City As String
        Public Property ZipCode As String
        Public Property PhoneNumber As String
        Public Property EmailAddress As String
    End Class
End Namespace
