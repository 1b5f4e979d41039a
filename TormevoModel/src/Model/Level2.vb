Namespace Tormevo.Model
    ''' <summary>
    ''' Level2 record, as the view models read it.
    ''' </summary>
    Public Class Level2
        Inherits Level
    End Class
End Namespace
