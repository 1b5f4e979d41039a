' Wraps one issuance question model and holds the answer view models listed under it. This class
' never fills the answer list: callers add to the list that BreastPumpIssuanceAnswers returns.
Imports Tormevo.Model

Public Class BreastPumpIssuanceQuestionVM

#Region " Member Variables "
    Dim m_BreastPumpIssuanceQuestion As BreastPumpIssuanceQuestion
    Dim m_BreastPumpIssuanceAnswers As IList(Of BreastPumpIssuanceAnswerVM)
#End Region

#Region " Constructor "
    ''' <summary>
    ''' The question must not be Nothing, because QuestionText and ID read it without a check.
    ''' </summary>
    Public Sub New(ByVal BreastPumpIssuanceQuestion As BreastPumpIssuanceQuestion)
        m_BreastPumpIssuanceQuestion = BreastPumpIssuanceQuestion
    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property BreastPumpIssuanceAnswers As IList(Of BreastPumpIssuanceAnswerVM)
        Get
            ' Creates the list empty on first read and returns that same instance afterwards, so
            ' items added through it are kept.
            If (m_BreastPumpIssuanceAnswers Is Nothing) Then
                m_BreastPumpIssuanceAnswers = New List(Of BreastPumpIssuanceAnswerVM)()
            End If
            Return m_BreastPumpIssuanceAnswers
        End Get
    End Property

    Public ReadOnly Property QuestionText As String
        Get
            Return m_BreastPumpIssuanceQuestion.QuestionText
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_BreastPumpIssuanceQuestion.ID
        End Get
    End Property
#End Region

End Class
