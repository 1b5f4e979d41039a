Namespace Tormevo.Model

    ''' <summary>
    ''' Breast pump issuance contact record, as the view models read it.
    ''' </summary>
    Public Class BreastPumpIssuanceContact
        Inherits ModelBase

        Public Property ActualReturnDate As Date?
        Public Property ExpectedReturnDate As Date?
        Public Property FollowUpCommentThreadID As Integer?
        Public Property FollowUpDate As Date?
        Public Property IndividualID As Integer
        Public Property InventoryTransaction As InventoryTransaction
        Public Property InventoryTransactionID As Integer
        Public Property IssuanceCommentThreadID As Integer
        Public Property IssuanceReason As Object
        Public Property IssuedDate As Date?
        Public Property IssueSignatureID As Integer?
        Public Property ProductType As ProductType
        Public Property ProductTypeID As Integer
        Public Property ReservedDate As Date?
        Public Property ReturnCommentThreadID As Integer?
        Public Property ReturnSignature As Signature
        Public Property ReturnSignatureID As Integer?


        ''' <summary>The breast pumps issued to the individual (a woman), newest last.</summary>
        Public Shared Function GetBreastPumpIssuanceContact(IndividualID As Integer) As List(Of BreastPumpIssuanceContact)
            Return DataServicesFactory.GetCertificationDataService().GetBreastPumpIssuanceContacts(IndividualID)
        End Function

        ''' <summary>The individual's certification in force today; Nothing when none is.</summary>
        Public Shared Function GetActiveCertificationDetails(IndividualID As Integer) As CertificationDetail
            Return DataServicesFactory.GetCertificationDataService().GetActiveCertificationDetails(IndividualID)
        End Function

        ''' <summary>The questions asked when a breast pump is issued, in sort order; only the active ones when ActiveOnly.</summary>
        Public Shared Function GetBreastPumpIssuanceQuestions(ActiveOnly As Boolean) As List(Of BreastPumpIssuanceQuestion)
            Return DataServicesFactory.GetCertificationDataService().GetBreastPumpIssuanceQuestions() _
                .Where(Function(q) Not ActiveOnly OrElse q.IsActive).OrderBy(Function(q) q.SortOrder).ToList()
        End Function

        ''' <summary>Stores the issuance as the individual's; returns its ID.</summary>
        Public Function AddorUpdateBreastPumpIssuanceContact(IndividualID As Integer) As Integer
            Me.IndividualID = IndividualID
            ID = DataServicesFactory.GetCertificationDataService().SaveBreastPumpIssuanceContact(Me)
            Return ID
        End Function

    End Class

End Namespace
