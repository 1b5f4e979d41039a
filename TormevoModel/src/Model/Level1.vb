Namespace Tormevo.Model
    ''' <summary>
    ''' Level1 record, as the view models read it.
    ''' </summary>
    Public Class Level1
        Inherits Level
    End Class
End Namespace
