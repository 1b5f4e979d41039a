Namespace Tormevo.Model

    ''' <summary>
    ''' Assessment question answer record, as the view models read it.
    ''' </summary>
    Public Class AssessmentQuestionAnswer
        Inherits ModelBase

    End Class

End Namespace
