Namespace Tormevo.Model

    ''' <summary>
    ''' Certification detail record, as the view models read it.
    ''' </summary>
    Public Class CertificationDetail
        Inherits ModelBase

    End Class

End Namespace
