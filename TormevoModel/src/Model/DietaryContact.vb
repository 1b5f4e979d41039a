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
            ' Creates the list on first use, so adding to a contact whose answers list is Nothing
            ' still works rather than failing.
            If AssessmentAnswers Is Nothing Then AssessmentAnswers = New List(Of AssessmentAnswer)
            AssessmentAnswers.Add(Answer)
        End Sub

        Public Sub AddInappropriateNutritionPractice(Practice As DietaryContactInappropriateNutritionPractice)
            ' Same lazy creation as for assessment answers: the list stays Nothing until the first
            ' practice is added.
            If InappropriateNutritionPractices Is Nothing Then InappropriateNutritionPractices = New List(Of DietaryContactInappropriateNutritionPractice)
            InappropriateNutritionPractices.Add(Practice)
        End Sub

        ''' <summary>Saves the contact (of its individual) with its assessment answers; takes and returns the ID it is stored under.</summary>
        Public Function AddorUpdateDietaryContactWithAssessmentAnswers() As Integer
            ' When an Individual object is attached, its ID overrides whatever IndividualID held,
            ' so the saved contact points at that individual; without one, the existing
            ' IndividualID is kept.
            If Individual IsNot Nothing Then IndividualID = Individual.ID
            ' The ID the data service returns is written onto this object before being returned,
            ' so the caller and the object agree on it.
            ID = DataServicesFactory.GetFamilyDataservice().SaveDietaryContact(Me)
            Return ID
        End Function

        ''' <summary>
        ''' Uses no state of this contact; the questions depend only on the category and age
        ''' category passed in.
        ''' </summary>
        Public Function GetAssessmentQuestions(Category As WicCategory, DietaryAgeCategoryID As Integer) As List(Of AssessmentQuestion)
            Return DataServicesFactory.GetFamilyDataservice().GetAssessmentQuestions(Category, DietaryAgeCategoryID)
        End Function

        Public Shared Function GetAllActiveAssessmentQuestions() As List(Of AssessmentQuestion)
            Return DataServicesFactory.GetFamilyDataservice().GetAllActiveAssessmentQuestions()
        End Function

    End Class

End Namespace
