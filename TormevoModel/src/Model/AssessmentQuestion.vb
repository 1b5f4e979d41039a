Namespace Tormevo.Model

    ''' <summary>
    ''' Assessment question record, as the view models read it.
    ''' </summary>
    Public Class AssessmentQuestion
        Inherits ModelBase

        Public Property QuestionText As String

    End Class

End Namespace
