Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Certification reinstatement reason lookup item.
    ''' </summary>
    Public Class CertificationReinstatementReason
        Inherits LookupBase

    End Class

End Namespace
