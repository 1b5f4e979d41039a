Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' State lookup value, as the view models read it.
    ''' </summary>
    Public Class State
        Inherits LookupBase

        Public Property Abbreviation As String
        Public Property FIPSCode As String
    End Class
End Namespace
