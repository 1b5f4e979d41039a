Namespace Tormevo.Model

    ''' <summary>
    ''' Assessment answer record, as the view models read it.
    ''' </summary>
    Public Class AssessmentAnswer
        Inherits ModelBase

        ''' <summary>
        ''' Nothing in this class keeps this object and AssessmentQuestionID in step, so changing
        ''' one leaves the other as it was.
        ''' </summary>
        Public Property AssessmentQuestion As AssessmentQuestion
        Public Property AssessmentQuestionAnswer As AssessmentQuestionAnswer
        Public Property AssessmentQuestionAnswerID As Integer
        Public Property AssessmentQuestionID As Integer
        Public Property DietaryContactID As Integer
        ''' <summary>
        ''' Nullable, unlike DietaryContactID, so an answer may have no family assessment contact.
        ''' </summary>
        Public Property FamilyAssessmentContactID As Integer?
        Public Property FreeFormAnswerText As String

    End Class

End Namespace
