Namespace Tormevo.Model

    ''' <summary>
    ''' Fund record, as the view models read it.
    ''' </summary>
    Public Class Fund
        Inherits ModelBase

        Public Property Name As String

    End Class

End Namespace
