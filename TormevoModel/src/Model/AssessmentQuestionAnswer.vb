Namespace Tormevo.Model

    ''' <summary>
    ''' Assessment question answer record, as the view models read it.
    ''' </summary>
    Public Class AssessmentQuestionAnswer
        Inherits ModelBase

        Public Property AnswerText As String
        Public Property IsFreeForm As Boolean
        Public Property ShowChildrenOnResponse As Boolean

    End Class

End Namespace
