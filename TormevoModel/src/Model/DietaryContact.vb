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

    End Class

End Namespace
