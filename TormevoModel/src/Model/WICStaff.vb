Namespace Tormevo.Model
    ''' <summary>
    ''' WICStaff record, as the view models read it.
    ''' </summary>
    Public Class WICStaff
        Inherits ModelBase

        Public Property Person As Person
        Public Property Name As String
        Public Property IsActive As Boolean
        Public Property Clinic As Clinic
        Public Property FirstName As String
        Public Property LastName As String
    End Class
End Namespace
