Namespace Tormevo.Model
    ''' <summary>
    ''' Level4 record, as the view models read it.
    ''' </summary>
    Public Class Level4
        Inherits Level
    End Class
End Namespace
