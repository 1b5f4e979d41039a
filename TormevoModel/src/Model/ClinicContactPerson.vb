Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic contact person record, as the view models read it.
    ''' </summary>
    Public Class ClinicContactPerson
        Inherits ModelBase

        Public Property ClinicContactPersonToPhones As List(Of Phone)
        Public Property Person As Person
        Public Property PersonID As Integer
        Public Property PrimaryTelephone As Object
        Public Property PrimaryTelephoneID As Integer
        Public Property Title As String

    End Class

End Namespace
