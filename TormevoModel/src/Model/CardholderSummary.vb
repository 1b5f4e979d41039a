Namespace Tormevo.Model

    ''' <summary>
    ''' Cardholder summary: result passed between the view models and the data services.
    ''' </summary>
    Public Class CardholderSummary

        Public Property ApSearchAddress As String
        Public Property ApSearchCardDeactReasonsVoluntary As Boolean
        Public Property ApSearchCardStatus As String
        Public Property ApSearchDOB As Date?
        Public Property ApSearchDOBDay As Integer?
        Public Property ApSearchDOBMonth As Integer?
        Public Property ApSearchDOBYear As Integer?
        Public Property ApSearchStatus As String
        Public Property ApSearchTermReasonCode As String

        ''' <summary>The reason the card holder's card was issued for (an issue reason's ReasonText).</summary>
        Public Property ApSearchIssueReasonDescription As String

    End Class

End Namespace
