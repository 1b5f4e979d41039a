Namespace Tormevo.Model
    ''' <summary>
    ''' State Agency record, as the view models read it.
    ''' </summary>
    Public Class StateAgency
        Inherits ModelBase

        Public Property StateAgencyName As String
        Public Property LocalAgencies As List(Of LocalAgency)
    End Class
End Namespace
