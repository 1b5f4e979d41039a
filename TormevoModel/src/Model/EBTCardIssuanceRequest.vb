Namespace Tormevo.Model

    ''' <summary>
    ''' EBT card issuance request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTCardIssuanceRequest

        Public Property FamilyIdentifier As String


        Public Sub New()
        End Sub

        ''' <summary>A request to issue the card of that number to the mock participant's household at that clinic.</summary>
        Public Sub New(CardNumber As String, Clinic As Clinic, Participant As MockParticipant)
            Me.CardNumber = CardNumber
            Me.ClinicID = If(Clinic Is Nothing, 0, Clinic.ID)
            Me.FamilyIdentifier = Participant.FamilyIdentifier
        End Sub

        ''' <summary>The number of the card issued.</summary>
        Public Property CardNumber As String

        ''' <summary>The clinic asking.</summary>
        Public Property ClinicID As Integer
    End Class

End Namespace
