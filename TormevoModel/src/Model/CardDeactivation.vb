Namespace Tormevo.Model

    ''' <summary>
    ''' Card deactivation record, as the view models read it.
    ''' </summary>
    Public Class CardDeactivation
        Inherits ModelBase

        ''' <summary>
        ''' The name written on the card, which DeactivateIDCard fills from the foster child or from
        ''' the issuance.
        ''' </summary>
        Public Property CardHolderName As String
        Public Property CardIssuance As CardIssuance
        Public Property CardNumberAsReturnedByEBTSystem As String
        Public Property DeactivateReason As Lookup.DeactivateReason
        Public Property Family As Family
        Public Property FamilyID As Integer
        Public Property InventoryTransaction As Object
        ''' <summary>
        ''' The reason ID that DeactivateIDCard copies into the record it creates, so it must be set
        ''' on this instance before that call.
        ''' </summary>
        Public Property lkDeactivateReasonID As Integer

        ''' <summary>
        ''' This reads no state of this record. It passes Nothing for the foster individual, so the
        ''' certification data service selects by family alone.
        ''' </summary>
        Public Function GetIDCardDeactivationsByFamily(FamilyID As Integer) As List(Of CardDeactivation)
            Return DataServicesFactory.GetCertificationDataService().GetCardDeactivations(FamilyID, Nothing)
        End Function

        ''' <summary>
        ''' This mirrors the family lookup: Nothing for the family, so the service selects by foster
        ''' individual alone.
        ''' </summary>
        Public Function GetIDCardDeactivationsByFosterIndividualID(FosterIndividualID As Integer) As List(Of CardDeactivation)
            Return DataServicesFactory.GetCertificationDataService().GetCardDeactivations(Nothing, FosterIndividualID)
        End Function

        ''' <summary>Deactivates the issued ID card (of the family, or of the foster child) for this record's reason; returns the deactivation saved.</summary>
        Public Function DeactivateIDCard(CardIssuance As CardIssuance, IsFoster As Boolean, FosterIndividual As Individual) As CardDeactivation
            ' This builds and saves a new record, not Me; CardIssuance must not be Nothing. The
            ' holder name comes from the foster child only when IsFoster is set and
            ' FosterIndividual is given, and otherwise from the issuance.
            Dim deactivation As New CardDeactivation With {.CardIssuance = CardIssuance, .FamilyID = CardIssuance.FamilyID, .CardHolderName = If(IsFoster AndAlso FosterIndividual IsNot Nothing, FosterIndividual.FullName, CardIssuance.CardHolderName), .lkDeactivateReasonID = lkDeactivateReasonID}
            ' The ID the service returns is put on the new record, so the caller gets a saved
            ' record back.
            deactivation.ID = DataServicesFactory.GetCertificationDataService().SaveCardDeactivation(deactivation)
            Return deactivation
        End Function

    End Class

End Namespace
