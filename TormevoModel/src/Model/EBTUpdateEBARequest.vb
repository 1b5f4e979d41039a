Namespace Tormevo.Model

    ''' <summary>
    ''' EBT update EBA request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTUpdateEBARequest

        Public Property FamilyIdentifier As String
        Public Property HouseholdStatusID As Integer


        Public Sub New()
        End Sub

        ''' <summary>The account of the family (or foster child), held by that parent/guardian/caretaker or proxy.</summary>
        Public Sub New(Clinic As Clinic, Family As Family, Individual As Individual, ParentGuardianCareTaker As ParentGuardianCareTaker, Proxy As Proxy)
            ClinicID = If(Clinic Is Nothing, 0, Clinic.ID)
            FamilyID = If(Family Is Nothing, 0, Family.ID)
            IndividualID = If(Individual Is Nothing, CType(Nothing, Integer?), Individual.ID)
            ParentGuardianCareTakerID = If(ParentGuardianCareTaker Is Nothing, CType(Nothing, Integer?), ParentGuardianCareTaker.ID)
            ProxyID = If(Proxy Is Nothing, CType(Nothing, Integer?), Proxy.ID)
            FamilyIdentifier = AccountIdentifier(Family, Individual)
        End Sub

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

        ''' <summary>
        ''' The EBT account a request is for: a foster child's own participant ID, else the family's WIC ID.
        ''' </summary>
        Friend Shared Function AccountIdentifier(Family As Family, Individual As Individual) As String
            If Individual IsNot Nothing AndAlso Individual.IsFosterChild AndAlso Not String.IsNullOrEmpty(Individual.ParticipantID) Then Return Individual.ParticipantID
            If Family IsNot Nothing Then Return Family.WicId.ToString()
            Return Nothing
        End Function
        ''' <summary>The account of the mock (compliance buy) participant.</summary>
        Public Sub New(Clinic As Clinic, Participant As MockParticipant)
            ClinicID = If(Clinic Is Nothing, 0, Clinic.ID)
            If Participant IsNot Nothing Then
                FamilyID = Participant.FamilyID
                FamilyIdentifier = Participant.FamilyIdentifier
            End If
        End Sub


    End Class

End Namespace
