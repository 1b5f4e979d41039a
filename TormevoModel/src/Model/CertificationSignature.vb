Namespace Tormevo.Model

    ''' <summary>
    ''' Certification signature record, as the view models read it.
    ''' </summary>
    Public Class CertificationSignature
        Inherits ModelBase

        ''' <summary>The signature image of the certification.</summary>
        Public Property Signature As Byte()

        ''' <summary>The certification signature of that ID; Nothing when there is none.</summary>
        Public Shared Function GetCertificationSignaturebyId(ID As Integer) As CertificationSignature
            Return DataServicesFactory.GetCertificationDataService().GetCertificationSignatureByID(ID)
        End Function

    End Class

End Namespace
