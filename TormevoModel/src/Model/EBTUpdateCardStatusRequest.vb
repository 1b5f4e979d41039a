Namespace Tormevo.Model

    ''' <summary>
    ''' EBT update card status request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTUpdateCardStatusRequest

        Public Sub New()
        End Sub

        ''' <summary>A request to change the status of the card of that number, issued as CardIssuanceID, at the clinic, for the reason given.</summary>
        Public Sub New(CardNumber As String, Clinic As Clinic, CardIssuanceID As Integer, DeactivateReasonID As Short)
            Me.CardNumber = CardNumber
            Me.ClinicID = If(Clinic Is Nothing, 0, Clinic.ID)
            Me.CardIssuanceID = CardIssuanceID
            Me.DeactivateReasonID = DeactivateReasonID
        End Sub

        ''' <summary>The number of the card whose status changes.</summary>
        Public Property CardNumber As String

        ''' <summary>The clinic asking.</summary>
        Public Property ClinicID As Integer

        ''' <summary>The issuance of the card.</summary>
        Public Property CardIssuanceID As Integer

        ''' <summary>Why the card is deactivated (lookup DeactivateReason ID).</summary>
        Public Property DeactivateReasonID As Short


    End Class

End Namespace
