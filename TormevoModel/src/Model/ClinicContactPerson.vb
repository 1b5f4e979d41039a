Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic contact person record, as the view models read it.
    ''' </summary>
    Public Class ClinicContactPerson
        Inherits ModelBase

        Public Property ClinicContactPersonToPhones As New List(Of ClinicContactPersonToPhone)
        Public Property Person As Person
        Public Property PersonID As Integer
        Public Property PrimaryTelephone As Object
        Public Property PrimaryTelephoneID As Integer
        Public Property Title As String

        ''' <summary>Adds the phone to the person's phones.</summary>
        Public Sub AddTelephoneObject(Telephone As Phone)
            ClinicContactPersonToPhones.Add(New ClinicContactPersonToPhone With {.ClinicContactPersonID = ID, .Phone = Telephone, .PhoneID = Telephone.ID})
        End Sub

        ''' <summary>Drops the phone from the person's phones.</summary>
        Public Sub RemoveTelephoneObject(Telephone As Phone)
            ClinicContactPersonToPhones.RemoveAll(Function(p) p.Phone Is Telephone)
        End Sub

    End Class

    ''' <summary>A phone of a clinic contact person.</summary>
    Public Class ClinicContactPersonToPhone
        Inherits ModelBase

        Public Property ClinicContactPersonID As Integer
        Public Property PhoneID As Integer
        Public Property Phone As Phone
    End Class

End Namespace
