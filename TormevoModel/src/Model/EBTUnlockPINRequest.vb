Namespace Tormevo.Model

    ''' <summary>
    ''' EBT unlock PIN request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTUnlockPINRequest

        Public Property FamilyIdentifier As String


        Public Sub New()
        End Sub

        ''' <summary>Unlocks the PIN of the card of that issuance.</summary>
        Public Sub New(CardNumber As String, Clinic As Clinic, Family As Family, Individual As Individual, CardIssuanceID As Integer)
            Me.CardNumber = CardNumber
            Me.CardIssuanceID = CardIssuanceID
            ClinicID = If(Clinic Is Nothing, 0, Clinic.ID)
            FamilyID = If(Family Is Nothing, 0, Family.ID)
            IndividualID = If(Individual Is Nothing, CType(Nothing, Integer?), Individual.ID)
            FamilyIdentifier = EBTUpdateEBARequest.AccountIdentifier(Family, Individual)
        End Sub

        ''' <summary>The number of the card.</summary>
        Public Property CardNumber As String
        ''' <summary>The issuance of the card.</summary>
        Public Property CardIssuanceID As Integer
        ''' <summary>The clinic that sends the request.</summary>
        Public Property ClinicID As Integer
        ''' <summary>The family of the account.</summary>
        Public Property FamilyID As Integer
        ''' <summary>The foster child of the account; Nothing for a family card.</summary>
        Public Property IndividualID As Integer?
    End Class

End Namespace
