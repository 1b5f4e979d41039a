Namespace Tormevo.Model
    ''' <summary>
    ''' A colour scheme the user can pick from the menu.
    ''' </summary>
    Public Class ctColorScheme
        Inherits ModelBase

        Public Property SchemeName As String
        Public Property Description As String
        Public Property DisplayOrder As Integer

        ''' <summary>Every colour scheme, in display order.</summary>
        Public Shared Function GetAll() As List(Of ctColorScheme)
            Return DataServicesFactory.GetCommonDataservice().GetColorSchemes()
        End Function
    End Class
End Namespace
