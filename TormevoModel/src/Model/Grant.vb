Namespace Tormevo.Model
    ''' <summary>
    ''' Grant record, as the view models read it.
    ''' </summary>
    Public Class Grant
        Inherits ModelBase

        Public Property GrantAwardDocuments As New List(Of GrantAwardDocument)
        Public Property GrantAllocations As New List(Of GrantAllocation)
        Public Property GrantTitle As String
        Public Property GrantStartDate As Date
        Public Property GrantEndDate As Date
        Public Property CurrentGrantAwardDocument As GrantAwardDocument
        Public Property CommentThreadID As Integer?
        ''' <summary>The grant's type; choosing one sets GrantTypeID, which the screens read back.</summary>
        Public Property GrantType As Lookup.GrantType
            Get
                Return m_GrantType
            End Get
            Set(value As Lookup.GrantType)
                m_GrantType = value
                If value IsNot Nothing Then GrantTypeID = value.ID
            End Set
        End Property
        Private m_GrantType As Lookup.GrantType
        Public Property LiquidationDate As Date
        Public Property GrantReferenceNumber As String
        Public Property CFDANumber As String
        Public Property AccountID As Integer
        Public Property LetterOfCredits As New List(Of LetterOfCredit)
        Public Property IsDeleted As Boolean
        Public Property GrantStatusID As Integer
        Public Property StateAgencyID As Integer
        Public Property GrantTypeID As Integer
        Public Property GrantAllocation As String
        Public Property LetterOfCredit As LetterOfCredit
        Public Property GrantAwardDocument As GrantAwardDocument

        Public Sub AddGrantAllocation(Allocation As GrantAllocation)
            GrantAllocations.Add(Allocation)
        End Sub

        Public Sub RemoveGrantAllocation(Allocation As GrantAllocation)
            GrantAllocations.Remove(Allocation)
        End Sub

        Public Sub AddGrantAwardDocument(Document As GrantAwardDocument)
            If GrantAwardDocuments Is Nothing Then GrantAwardDocuments = New List(Of GrantAwardDocument)
            GrantAwardDocuments.Add(Document)
        End Sub

        Public Sub RemoveGrantAwardDocument(Document As GrantAwardDocument)
            If GrantAwardDocuments IsNot Nothing Then GrantAwardDocuments.Remove(Document)
        End Sub

        Public Sub AddLetterOfCredit(Letter As LetterOfCredit)
            If LetterOfCredits Is Nothing Then LetterOfCredits = New List(Of LetterOfCredit)
            LetterOfCredits.Add(Letter)
        End Sub

        Public Sub RemoveLetterOfCredit(Letter As LetterOfCredit)
            If LetterOfCredits IsNot Nothing Then LetterOfCredits.Remove(Letter)
        End Sub

        ''' <summary>
        ''' Saves the grant with its allocations, award documents and letters of credit; a new grant
        ''' takes the ID it was saved under.
        ''' </summary>
        Public Sub AddorUpdate()
            ID = DataServicesFactory.GetFinanceDataService().SaveGrant(Me)
        End Sub

        ''' <summary>
        ''' The grants of the type (0 for every type) running in the year, deleted ones left out.
        ''' </summary>
        Public Shared Function GetAllGrants(GrantTypeID As Integer, GrantYear As Integer) As List(Of Grant)
            Return DataServicesFactory.GetFinanceDataService().GetAllGrants(GrantTypeID, GrantYear)
        End Function

        ''' <summary>
        ''' Removes a grant that was saved with IsDeleted set.
        ''' </summary>
        Public Shared Sub FinishSoftDeletionOfGrant(GrantID As Integer)
            DataServicesFactory.GetFinanceDataService().FinishSoftDeletionOfGrant(GrantID)
        End Sub
    End Class
End Namespace
