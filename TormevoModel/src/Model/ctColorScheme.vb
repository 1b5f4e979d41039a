Namespace Tormevo.Model
    ''' <summary>
    ''' A colour scheme the user can pick from the menu.
    ''' </summary>
    Public Class ctColorScheme
        Public Property ID As Integer
        Public Property SchemeName As String
        Public Property Description As String
        Public Property DisplayOrder As Integer
    End Class
End Namespace
