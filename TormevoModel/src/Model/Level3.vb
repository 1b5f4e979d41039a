Namespace Tormevo.Model
    ''' <summary>
    ''' Level3 record, as the view models read it.
    ''' </summary>
    Public Class Level3
        Inherits Level
    End Class
End Namespace
