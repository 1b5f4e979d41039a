Namespace Tormevo.Model

    ''' <summary>
    ''' Certification signature record, as the view models read it.
    ''' </summary>
    Public Class CertificationSignature
        Inherits ModelBase

    End Class

End Namespace
