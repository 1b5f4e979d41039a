Namespace Tormevo.Model

    ''' <summary>
    ''' EBT card issuance request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTCardIssuanceRequest

        Public Property FamilyIdentifier As String


        Public Sub New()
        End Sub

        ''' <summary>Issues that card to the account of the family (or foster child), to that holder.</summary>
        Public Sub New(CardNumber As String, Clinic As Clinic, Family As Family, Individual As Individual, ParentGuardianCareTaker As ParentGuardianCareTaker, Proxy As Proxy)
            Me.CardNumber = CardNumber
            ClinicID = If(Clinic Is Nothing, 0, Clinic.ID)
            FamilyID = If(Family Is Nothing, 0, Family.ID)
            IndividualID = If(Individual Is Nothing, CType(Nothing, Integer?), Individual.ID)
            ParentGuardianCareTakerID = If(ParentGuardianCareTaker Is Nothing, CType(Nothing, Integer?), ParentGuardianCareTaker.ID)
            ProxyID = If(Proxy Is Nothing, CType(Nothing, Integer?), Proxy.ID)
            FamilyIdentifier = EBTUpdateEBARequest.AccountIdentifier(Family, Individual)
        End Sub

        ''' <summary>The number of the card to issue.</summary>
        Public Property CardNumber As String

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
        ''' <summary>Issues that card to the account of the mock (compliance buy) participant.</summary>
        Public Sub New(CardNumber As String, Clinic As Clinic, Participant As MockParticipant)
            Me.CardNumber = CardNumber
            ClinicID = If(Clinic Is Nothing, 0, Clinic.ID)
            If Participant IsNot Nothing Then
                FamilyID = Participant.FamilyID
                FamilyIdentifier = Participant.FamilyIdentifier
            End If
        End Sub


    End Class

End Namespace
