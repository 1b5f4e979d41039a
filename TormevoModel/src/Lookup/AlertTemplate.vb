Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' A ready-made alert: picking it fills the alert's title and text.
    ''' </summary>
    Public Class AlertTemplate
        Inherits LookupBase

        Public Property Title As String
        Public Property Text As String
    End Class

End Namespace
