Namespace Tormevo.Model
    ''' <summary>
    ''' Person record, as the view models read it.
    ''' </summary>
    Public Class Person
        Inherits ModelBase

        Public Property FirstName As String
        Public Property LastName As String
        Public Property EmailAddress As String
        Public Property MiddleName As String
        Public Property Prefix As String
        Public Property Suffix As String
    End Class
End Namespace
