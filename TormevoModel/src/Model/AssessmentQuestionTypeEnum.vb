Namespace Tormevo.Model

    ''' <summary>Who an assessment question is asked of (AssessmentQuestion.ctAssessmentQuestionTypeID).</summary>
    Public Enum AssessmentQuestionTypeEnum
        Vendor = 2
    End Enum

End Namespace
