Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Certification termination reason lookup item.
    ''' </summary>
    Public Class CertificationTerminationReason
        Inherits LookupBase

    End Class

End Namespace
