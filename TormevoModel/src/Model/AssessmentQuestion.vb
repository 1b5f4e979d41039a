Namespace Tormevo.Model

    ''' <summary>
    ''' Assessment question record, as the view models read it.
    ''' </summary>
    Public Class AssessmentQuestion
        Inherits ModelBase

        Public Property ctAssessmentQuestionTypeID As Integer
        Public Property QuestionText As String
        Public Property SortOrder As Integer

        ''' <summary>The WIC category (WicCategory) the question is asked of; Nothing for every category.</summary>
        Public Property WICCategoryID As Integer?

        ''' <summary>The dietary age category the question is asked of; Nothing for every one.</summary>
        Public Property DietaryAgeCategoryID As Integer?

        ''' <summary>True for the questions of the vendor assessment (authorization), not of a participant.</summary>
        Public Property IsVendorAssessment As Boolean

        ''' <summary>The answers a participant may choose, in display order.</summary>
        Public Property AssessmentQuestionAnswers As New List(Of AssessmentQuestionAnswer)

    End Class

End Namespace
