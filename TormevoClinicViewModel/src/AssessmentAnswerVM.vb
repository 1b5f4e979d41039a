' Wraps one AssessmentAnswer to produce the display text for either a chosen answer or a free-form
' answer. AssessmentAnswers creates these wrappers and files them under the matching
' AssessmentQuestionVM.
Imports Tormevo.Model

Public Class AssessmentAnswerVM

#Region "Fields"
    Private m_AssessmentAnswer As AssessmentAnswer

#End Region

#Region "Constructor"
    Public Sub New(AssessmentAnswer As AssessmentAnswer)
        m_AssessmentAnswer = AssessmentAnswer
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property AnswerText() As String
        Get
            ' When the chosen answer is free-form, both texts are shown, so "Other" plus "my note"
            ' gives "Other ( my note)". When no answer was chosen, only the free-form text is
            ' returned.
            If m_AssessmentAnswer.AssessmentQuestionAnswer IsNot Nothing AndAlso m_AssessmentAnswer.AssessmentQuestionAnswer.IsFreeForm Then
                Return m_AssessmentAnswer.AssessmentQuestionAnswer.AnswerText & " ( " & m_AssessmentAnswer.FreeFormAnswerText & ")"
            Else
                Return If(m_AssessmentAnswer.AssessmentQuestionAnswer IsNot Nothing, m_AssessmentAnswer.AssessmentQuestionAnswer.AnswerText, m_AssessmentAnswer.FreeFormAnswerText)
            End If
        End Get
    End Property

#End Region

End Class
