Namespace Tormevo.Model
    ''' <summary>
    ''' Local Agency Contact Person record, as the view models read it.
    ''' </summary>
    Public Class LocalAgencyContactPerson
        Inherits ModelBase
        Public Property Person As Person
        Public Property PrimaryTelephone As Phone
        Public Property PrimaryTelephoneID As Integer
        Public Property Title As String
        Public Property Telephones As New List(Of Phone)
        Public Property PersonID As Integer

        ''' <summary>Adds the phone to the person's phones.</summary>
        Public Sub AddTelephoneObject(Telephone As Phone)
            Telephones.Add(Telephone)
        End Sub

        ''' <summary>Drops the phone from the person's phones.</summary>
        Public Sub RemoveTelephoneObject(Telephone As Phone)
            Telephones.Remove(Telephone)
        End Sub
    End Class
End Namespace
