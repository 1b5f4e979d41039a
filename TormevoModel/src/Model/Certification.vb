Namespace Tormevo.Model

    ''' <summary>
    ''' Certification record, as the view models read it.
    ''' </summary>
    Public Class Certification
        Inherits ModelBase

    End Class

End Namespace
