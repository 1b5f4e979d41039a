Namespace Tormevo.Model

    ''' <summary>
    ''' EBT card replacement request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTCardReplacementRequest

        Public Property FamilyIdentifier As String


        Public Sub New()
        End Sub

        ''' <summary>
        ''' A request to replace the mock participant household's card OldCardNumber (issued as
        ''' CardIssuanceID) with the card CardNumber at that clinic, for the deactivation reason given.
        ''' </summary>
        Public Sub New(OldCardNumber As String, CardNumber As String, Clinic As Clinic, Participant As MockParticipant, CardIssuanceID As Integer, DeactivateReasonID As Short)
            Me.OldCardNumber = OldCardNumber
            Me.CardNumber = CardNumber
            Me.ClinicID = If(Clinic Is Nothing, 0, Clinic.ID)
            Me.FamilyIdentifier = Participant.FamilyIdentifier
            Me.CardIssuanceID = CardIssuanceID
            Me.DeactivateReasonID = DeactivateReasonID
        End Sub

        ''' <summary>The number of the card replaced.</summary>
        Public Property OldCardNumber As String
        ''' <summary>The number of the new card.</summary>
        Public Property CardNumber As String
        ''' <summary>The clinic asking.</summary>
        Public Property ClinicID As Integer
        ''' <summary>The issuance of the card replaced.</summary>
        Public Property CardIssuanceID As Integer
        Public Property DeactivateReasonID As Short
    End Class

End Namespace
