Namespace Tormevo.Model

    ''' <summary>
    ''' Food record, as the view models read it.
    ''' </summary>
    Public Class Food
        Inherits ModelBase

    End Class

End Namespace
