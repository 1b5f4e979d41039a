Namespace Tormevo.Model
    ''' <summary>
    ''' Regional Area Contact Person record, as the view models read it.
    ''' </summary>
    Public Class RegionalAreaContactPerson
        Inherits ModelBase
        Public Property Person As Person
        Public Property PrimaryTelephone As Phone
        Public Property PrimaryTelephoneID As Integer
        Public Property Title As String
        Public Property Telephones As New List(Of Phone)
        Public Property PersonID As Integer
    End Class
End Namespace
