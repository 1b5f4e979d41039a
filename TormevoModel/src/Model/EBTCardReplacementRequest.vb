Namespace Tormevo.Model

    ''' <summary>
    ''' EBT card replacement request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTCardReplacementRequest

        Public Property FamilyIdentifier As String


        Public Sub New()
        End Sub

        ''' <summary>Replaces the card of that issuance (deactivated for that reason) by the new card, for the same holder.</summary>
        Public Sub New(CardNumber As String, NewCardNumber As String, Clinic As Clinic, Family As Family, Individual As Individual, ParentGuardianCareTaker As ParentGuardianCareTaker, Proxy As Proxy, CardIssuanceID As Integer, DeactivateReasonID As Short)
            Me.CardNumber = CardNumber
            Me.NewCardNumber = NewCardNumber
            Me.CardIssuanceID = CardIssuanceID
            Me.DeactivateReasonID = DeactivateReasonID
            ClinicID = If(Clinic Is Nothing, 0, Clinic.ID)
            FamilyID = If(Family Is Nothing, 0, Family.ID)
            IndividualID = If(Individual Is Nothing, CType(Nothing, Integer?), Individual.ID)
            ParentGuardianCareTakerID = If(ParentGuardianCareTaker Is Nothing, CType(Nothing, Integer?), ParentGuardianCareTaker.ID)
            ProxyID = If(Proxy Is Nothing, CType(Nothing, Integer?), Proxy.ID)
            FamilyIdentifier = EBTUpdateEBARequest.AccountIdentifier(Family, Individual)
        End Sub

        ''' <summary>The number of the card being replaced.</summary>
        Public Property CardNumber As String
        ''' <summary>The number of the new card.</summary>
        Public Property NewCardNumber As String
        ''' <summary>The issuance of the card being replaced.</summary>
        Public Property CardIssuanceID As Integer
        ''' <summary>Why the old card is deactivated.</summary>
        Public Property DeactivateReasonID As Short

        ''' <summary>The clinic that sends the request.</summary>
        Public Property ClinicID As Integer
        ''' <summary>The family of the account.</summary>
        Public Property FamilyID As Integer
        ''' <summary>The participant (a foster child's own account) or the individual the request names; Nothing for none.</summary>
        Public Property IndividualID As Integer?
        ''' <summary>The parent, guardian or caretaker who holds the card; Nothing for none.</summary>
        Public Property ParentGuardianCareTakerID As Integer?
        ''' <summary>The proxy who holds the card; Nothing for none.</summary>
        Public Property ProxyID As Integer?
        ''' <summary>Replaces the card of the mock (compliance buy) participant's issuance by the new card.</summary>
        Public Sub New(CardNumber As String, NewCardNumber As String, Clinic As Clinic, Participant As MockParticipant, CardIssuanceID As Integer, DeactivateReasonID As Short)
            Me.CardNumber = CardNumber
            Me.NewCardNumber = NewCardNumber
            Me.CardIssuanceID = CardIssuanceID
            Me.DeactivateReasonID = DeactivateReasonID
            ClinicID = If(Clinic Is Nothing, 0, Clinic.ID)
            If Participant IsNot Nothing Then
                FamilyID = Participant.FamilyID
                FamilyIdentifier = Participant.FamilyIdentifier
            End If
        End Sub


        ''' <summary>The number of the card replaced.</summary>
        Public Property OldCardNumber As String
    End Class

End Namespace
