Namespace Tormevo.Model
    ''' <summary>
    ''' NTEAlgorithm record, as the view models read it.
    ''' </summary>
    Public Class NTEAlgorithm
        Inherits ModelBase

        Public Property Name As String
    End Class
End Namespace
