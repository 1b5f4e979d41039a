Namespace Tormevo.Model
    ''' <summary>
    ''' Signature record, as the view models read it.
    ''' </summary>
    Public Class Signature
        Inherits ModelBase

        Public Property ParentGuardianCareTakerID As Integer?
        Public Property ProxyID As Integer?
        Public Property StaffID As Integer?
        Public Property LocalFilePath As String
        Public Property DateTimeCaptured As Date
        Public Property CapturedByAppUserID As Integer

        Public Shared Function GetSignaturebyId(ID As Integer) As Signature
            Return DataServicesFactory.GetCertificationDataService().GetSignaturebyId(ID)
        End Function

        ''' <summary>Stores the signature and returns it with the ID it was stored under.</summary>
        Public Shared Function SaveOrUpdateSignature(Signature As Signature) As Signature
            Signature.Save()
            Return Signature
        End Function

        ''' <summary>Stores this signature; a new one takes the ID it was stored under.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetCertificationDataService().SaveSignature(Me)
        End Sub
    End Class
End Namespace
