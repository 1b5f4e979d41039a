Namespace Tormevo.Model
    ''' <summary>
    ''' Income History Item record, as the view models read it.
    ''' </summary>
    Public Class IncomeHistoryItem
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property CommentThreadID As Integer?
        Public Property SelfDeclaredIncomeRangeID As Integer?
        Public Property IncomeDetails As List(Of IncomeDetail)
        ''' <summary>
        ''' AdjunctDetails starts as an empty list, while IncomeDetails and ScannedDocuments stay
        ''' Nothing until they are set or loaded.
        ''' </summary>
        Public Property AdjunctDetails As New List(Of AdjunctDetail)
        Public Property ContactDate As Date
        Public Property IncomeContactID As Integer
        Public Property FamilyCount As Integer
        Public Property ExpectedInfantCount As Integer
        Public Property TotalIncome As Decimal
        Public Property ctTotalIncomeFrequencyID As Integer
        Public Property FamilyEligible As String
        Public Property lkZeroIncomeReasonID As Integer
        Public Property SelfDeclaredIncome As Decimal
        Public Property SelfDeclaredIncomeRange As SelfDeclaredIncomeRange
        ''' <summary>Reads the income and adjunct details of the history item's income contact as stored.</summary>
        Public Sub GetIncomeContactAllDetails()
            ' IncomeContactID must be set before this call, since it alone picks the contact that
            ' is read.
            Dim contact As IncomeContact = DataServicesFactory.GetFamilyDataservice().GetIncomeContact(IncomeContactID)
            ' When no contact is found, both lists keep whatever they held before the call.
            If contact Is Nothing Then Return
            ' A contact without lists gives empty lists, so after a successful read both lists can
            ' be enumerated without a null check.
            IncomeDetails = If(contact.IncomeDetails, New List(Of IncomeDetail))
            AdjunctDetails = If(contact.AdjunctDetails, New List(Of AdjunctDetail))
        End Sub

    End Class
End Namespace
