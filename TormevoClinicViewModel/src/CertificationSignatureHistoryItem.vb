' Builds a read-only display row for one certification signature. The constructor fetches the
' signature by ID through the certification data service. It copies the capture date, the
' capturing user's name, the signer's name and the given description into fields that getter-only
' properties expose. The signer's name comes from whichever signer ID the signature carries, and
' all names are upper-cased.
Imports Tormevo.Model

Public Class CertificationSignatureHistoryItem
    Inherits ViewModelBase

    Private m_documentType As String
    Private m_signedBy As String
    Private m_capturedByAppUser As String
    Private m_dateCaptured As String
    Private m_signatureID As Integer
    Private m_SignatureObject As Tormevo.Model.Signature

    Public ReadOnly Property DocumentType As String
        Get
            Return m_documentType
        End Get
    End Property

    Public ReadOnly Property SignedBy As String
        Get
            Return m_signedBy
        End Get
    End Property

    Public ReadOnly Property CapturedByAppUser As String
        Get
            Return m_capturedByAppUser
        End Get
    End Property

    Public ReadOnly Property DateCaptured As String
        Get
            Return m_dateCaptured
        End Get
    End Property


    Public ReadOnly Property SignatureID As Integer
        Get
            Return m_signatureID
        End Get
    End Property

    Public ReadOnly Property SignatureObject As Tormevo.Model.Signature
        Get
            Return m_SignatureObject
        End Get
    End Property

    ''' <summary>
    ''' If no signature is found for the ID, only SignatureID is set, and every other property stays
    ''' Nothing, so bindings must tolerate null values.
    ''' </summary>
    Public Sub New(description As String, signatureItemID As Integer, familyID As Integer)

        m_signatureID = signatureItemID

        Dim signature As Tormevo.Model.Signature = Tormevo.Model.DataServicesFactory.GetCertificationDataService.GetSignaturebyId(m_signatureID)

        If Not signature Is Nothing Then

            ' The time part is dropped and the date is formatted with the current culture's short
            ' date pattern.
            m_dateCaptured = signature.DateTimeCaptured.Date.ToShortDateString
            m_capturedByAppUser = AppUser.GetFullName(signature.CapturedByAppUserID).ToUpper
            m_signedBy = GetSignedByName(signature)
            m_documentType = description
            m_SignatureObject = signature
        End If


    End Sub

    ''' <summary>
    ''' Checks the signer IDs in a fixed order: parent/guardian/caretaker first, then proxy, then
    ''' staff. The first ID with a value decides the name, even if another ID is also set. Returns
    ''' String.Empty when no ID is set or when the proxy lookup returns Nothing.
    ''' </summary>
    Private Function GetSignedByName(ByRef signatureItem As Signature) As String
        Dim signedBy As String = String.Empty

        If signatureItem.ParentGuardianCareTakerID.HasValue() Then
            Dim pgct As Tormevo.Model.ParentGuardianCareTaker = Tormevo.Model.Family.GetParentGuardianCareTaker(signatureItem.ParentGuardianCareTakerID.Value)
            signedBy = (pgct.FirstName & " " & pgct.LastName).ToUpper
        ElseIf signatureItem.ProxyID.HasValue() Then
            Dim proxy As Tormevo.Model.Proxy = Tormevo.Model.Family.GetProxy(signatureItem.ProxyID.Value)
            If Not proxy Is Nothing Then
                signedBy = (proxy.FirstName & " " & proxy.LastName).ToUpper
            End If
        ElseIf signatureItem.StaffID.HasValue() Then
            signedBy = AppUser.GetFullName(signatureItem.StaffID.Value).ToUpper
        End If

        Return signedBy
    End Function

End Class
