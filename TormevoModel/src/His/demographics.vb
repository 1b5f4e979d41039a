Namespace Tormevo.Model.His
    ''' <summary>
    ''' demographics record, as the view models read it.
    ''' </summary>
    Public Class demographics
        ''' <summary>
        ''' Every field here, dob included, is kept as the string received, so a reader that needs a
        ''' date or number must parse it itself and allow for an empty or Nothing value.
        ''' </summary>
        Public Property ssn As String
        Public Property dob As String
        Public Property race As String
        Public Property hispanicInd As String
        Public Property gender As String
        Public Property prefLanguage As String
        Public Property familyId As String
        Public Property LName As String
        Public Property FName As String
        Public Property MInitial As String
        Public Property NSuffix As String
    End Class
End Namespace
