Namespace Tormevo.Model
    ''' <summary>
    ''' Grant record, as the view models read it.
    ''' </summary>
    Public Class Grant
        Inherits ModelBase

        Public Property GrantAwardDocuments As List(Of GrantAwardDocument)
        Public Property GrantAllocations As String
        Public Property GrantTitle As String
        Public Property GrantStartDate As Date
        Public Property GrantEndDate As Date
        Public Property CurrentGrantAwardDocument As GrantAwardDocument
        Public Property CommentThreadID As Integer?
        Public Property GrantType As Lookup.GrantType
        Public Property LiquidationDate As Date
        Public Property GrantReferenceNumber As String
        Public Property CFDANumber As String
        Public Property AccountID As Integer
        Public Property LetterOfCredits As List(Of LetterOfCredit)
        Public Property IsDeleted As Boolean
        Public Property GrantStatusID As Integer
        Public Property StateAgencyID As Integer
        Public Property GrantTypeID As Integer
        Public Property GrantAllocation As String
        Public Property LetterOfCredit As LetterOfCredit
        Public Property GrantAwardDocument As GrantAwardDocument
    End Class
End Namespace
