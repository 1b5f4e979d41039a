Namespace Tormevo.Model

    ''' <summary>
    ''' County record, as the view models read it.
    ''' </summary>
    Public Class County
        Inherits ModelBase

        Public Property CountyName As Object
        Public Property FIPSCode As String
        Public Property State As Lookup.State

    End Class

End Namespace
