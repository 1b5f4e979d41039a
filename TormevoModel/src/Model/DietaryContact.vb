Namespace Tormevo.Model

    ''' <summary>
    ''' Dietary contact record, as the view models read it.
    ''' </summary>
    Public Class DietaryContact
        Inherits ModelBase

        Public Property AssessmentAnswers As List(Of AssessmentAnswer)
        Public Property CommentThreadID As Integer?
        Public Property ContactDate As Date
        Public Property ContactStaffAppUser As AppUser
        Public Property ContactStaffAppUserID As Integer
        Public Property InappropriateNutritionPractices As List(Of DietaryContactInappropriateNutritionPractice)
        Public Property Individual As Individual
        Public Property IndividualID As Integer
        Public Property IsLockedAfterCertification As Boolean
        Public Property ScannedDocuments As List(Of ScannedDocument)

        Public Sub AddAssessmentAnswer(Answer As AssessmentAnswer)
            If AssessmentAnswers Is Nothing Then AssessmentAnswers = New List(Of AssessmentAnswer)
            AssessmentAnswers.Add(Answer)
        End Sub

        Public Sub AddInappropriateNutritionPractice(Practice As DietaryContactInappropriateNutritionPractice)
            If InappropriateNutritionPractices Is Nothing Then InappropriateNutritionPractices = New List(Of DietaryContactInappropriateNutritionPractice)
            InappropriateNutritionPractices.Add(Practice)
        End Sub

        ''' <summary>
        ''' Saves the contact with its answers and practices (a new record when ID is 0), keeps the
        ''' ID given and returns how many records were written.
        ''' </summary>
        Public Function AddorUpdateDietaryContactWithAssessmentAnswers() As Integer
            ID = DataServicesFactory.GetCertificationDataService().SaveDietaryContact(Me)
            Return 1 + If(AssessmentAnswers?.Count, 0) + If(InappropriateNutritionPractices?.Count, 0)
        End Function

        ''' <summary>The active questions asked of that WIC category (its code) and dietary age category.</summary>
        Public Function GetAssessmentQuestions(WicCategory As Object, DietaryAgeCategoryID As Integer) As List(Of AssessmentQuestion)
            Return DataServicesFactory.GetCertificationDataService().GetAssessmentQuestions(WicCategory.ToString(), DietaryAgeCategoryID)
        End Function

        Public Shared Function GetAllActiveAssessmentQuestions() As List(Of AssessmentQuestion)
            Return DataServicesFactory.GetCertificationDataService().GetAllActiveAssessmentQuestions()
        End Function

    End Class

End Namespace
