Namespace Tormevo.Model
    ''' <summary>
    ''' One question and the answer picked for it on a portal assessment (diet and health, family,
    ''' health, eco-social or participant demographics); screens match it by ID, else by text.
    ''' </summary>
    Public Class TelehealthAssessmentQA
        Public Property QuestionID As Integer
        Public Property QuestionText As String
        Public Property AnswerID As Integer
        Public Property AnswerText As String
    End Class
End Namespace
