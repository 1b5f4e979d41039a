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
        Public Property Department As String
        Public Property Division As String
        Public Property Manager As String

        ''' <summary>First and last name, as lists and notices show the person.</summary>
        Public ReadOnly Property FullName As String
            Get
                Return FirstName & " " & LastName
            End Get
        End Property
    End Class
End Namespace
