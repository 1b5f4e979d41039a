Namespace Tormevo.Model

    ''' <summary>
    ''' Card issuance record, as the view models read it.
    ''' </summary>
    Public Class CardIssuance
        Inherits ModelBase

        Public Property CardHolderName As String
        Public Property FamilyID As Integer
        Public Property FosterIndividual As Individual
        Public Property FosterIndividualID As Integer?
        Public Property InventoryTransaction As Object
        Public Property ParentGuardianCareTaker As ParentGuardianCareTaker
        Public Property ParentGuardianCareTakerID As Integer?
        Public Property Proxy As Proxy
        Public Property ProxyID As Integer?
        Public Property CardNumber As String
        Public Property ClinicID As Integer
        Public Property IssueDate As Date

        Public Function GetCardIssuances(FamilyID As Integer) As List(Of CardIssuance)
            Return DataServicesFactory.GetCertificationDataService().GetCardIssuances(FamilyID, Nothing)
        End Function

        Public Function GetFosterCardIssuances(FosterIndividualID As Integer) As List(Of CardIssuance)
            Return DataServicesFactory.GetCertificationDataService().GetCardIssuances(Nothing, FosterIndividualID)
        End Function

        ''' <summary>Issues the ID card of that number to the family (or the foster child) at the clinic, today; returns it saved.</summary>
        Public Function IssueIDCard(CardNumber As String, FamilyID As Integer, ClinicID As Integer, FosterIndividual As Individual, IsFoster As Boolean) As CardIssuance
            Me.CardNumber = CardNumber
            Me.FamilyID = FamilyID
            Me.ClinicID = ClinicID
            Me.IssueDate = Date.Today
            CardTypeAssociationID = IDCardTypeAssociationID
            If IsFoster Then
                Me.FosterIndividual = FosterIndividual
                FosterIndividualID = FosterIndividual.ID
            End If
            CardTypeAssociationID = IDCardTypeAssociationID
            ID = DataServicesFactory.GetCertificationDataService().SaveCardIssuance(Me)
            Return Me
        End Function

        ''' <summary>A card may be issued to a family only while one of its members is certified.</summary>
        Public Shared Function CheckCertification(FamilyID As Integer) As Boolean
            Return Family.GetIndividuals(FamilyID).Any(Function(i) i.IsCertified)
        End Function

        ''' <summary>A foster child gets a card only while a certification of the child runs today.</summary>
        Public Shared Function CheckFosterChildCertification(IndividualID As Integer) As Boolean
            Return DataServicesFactory.GetCertificationDataService().GetCertificationsByIndividualID(IndividualID).Any(Function(c) c.StartDate.Date <= Date.Today AndAlso Date.Today <= c.EndDate.Date)
        End Function

        ''' <summary>True when the card number's last digit is its Luhn (mod 10) check digit.</summary>
        Public Shared Function IsValidLuhnCheckDigit(CardNumber As String) As Boolean
            If String.IsNullOrEmpty(CardNumber) OrElse Not CardNumber.All(AddressOf Char.IsDigit) Then Return False
            Dim sum As Integer = 0
            For i As Integer = 0 To CardNumber.Length - 1
                Dim digit As Integer = AscW(CardNumber(CardNumber.Length - 1 - i)) - AscW("0"c)
                If i Mod 2 = 1 Then digit = If(digit * 2 > 9, digit * 2 - 9, digit * 2)
                sum += digit
            Next
            Return sum Mod 10 = 0
        End Function

        ''' <summary>The card type association of ID cards (as the ID card screens check for duplicates).</summary>
        Public Const IDCardTypeAssociationID As Integer = 7

        ''' <summary>The kind of card issued (IDCardTypeAssociationID for ID cards).</summary>
        Public Property CardTypeAssociationID As Integer

        ''' <summary>True when a card of that number and card type association was already issued.</summary>
        Public Shared Function IsCardNumberAlreadyUsed(CardNumber As String, CardTypeAssociationID As Integer) As Boolean
            Return DataServicesFactory.GetCertificationDataService().IsCardNumberAlreadyUsed(CardNumber, CardTypeAssociationID)
        End Function


        ''' <summary>
        ''' The mock participant household's latest card issuance not deactivated, with its card
        ''' number; Nothing when the household has no active card.
        ''' </summary>
        Public Shared Function GetLatestMockParticipantCardIssuance(Participant As MockParticipant) As Tuple(Of String, CardIssuance)
            Dim _Issuance = DataServicesFactory.GetVendorDataservice().GetLatestMockParticipantCardIssuance(Participant.ID)
            Return If(_Issuance Is Nothing, Nothing, Tuple.Create(_Issuance.CardNumber, _Issuance))
        End Function

        ''' <summary>
        ''' Issues the card of that number (a product of that type) to the mock participant's
        ''' household at its clinic; Nothing when no active product of that type is in inventory.
        ''' </summary>
        Public Function IssueCardForMockParticipant(CardNumber As String, Participant As MockParticipant, ProductType As ProductTypes) As CardIssuance
            Return DataServicesFactory.GetVendorDataservice().IssueMockParticipantCard(CardNumber, Participant.ID, ProductType, AppUser.LoggedInUserID)
        End Function
    End Class

End Namespace
