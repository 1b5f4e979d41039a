' Provides the display text of a breast pump issuance answer: the linked predefined answer's text
' when one exists, otherwise the free-form answer text.
Imports Tormevo.Model
Public Class BreastPumpIssuanceAnswerVM
    Private m_BreastPumpIssuanceAnswer As BreastPumpIssuanceAnswer
    Public Sub New(BreastPumpIssuanceAnswer As BreastPumpIssuanceAnswer)
        m_BreastPumpIssuanceAnswer = BreastPumpIssuanceAnswer
    End Sub
    ReadOnly Property AnswerText() As String
        Get
            Return If(Not m_BreastPumpIssuanceAnswer.BreastPumpIssuanceQuestionAnswer Is Nothing, m_BreastPumpIssuanceAnswer.BreastPumpIssuanceQuestionAnswer.AnswerText, m_BreastPumpIssuanceAnswer.FreeFormAnswerText)
        End Get

    End Property

End Class
