Namespace Tormevo.Model
    ''' <summary>
    ''' A chart-of-accounts code at any of the four levels (Level1 to Level4 share these fields).
    ''' </summary>
    Public Class Level
        Inherits ModelBase

        Public Property Name As String
        Public Property Code As String
        Public Property DisplayOrder As Integer
        Public Property IsEnabled As Boolean
    End Class
End Namespace
