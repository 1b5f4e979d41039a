' Extends UpcNutritionAssessmentQuestion with stored values for a question's type, ID, category
' and type names, its answers and a changed flag. Every setter here simply stores the value, with
' no validation and no change notification.
Imports Tormevo.Model


Public Class NutritionAssessmentQuestions
    Inherits UpcNutritionAssessmentQuestion

#Region "Member Variables"

    Private m_NutritionAssessmentQuestionType As String
    Private m_QuestionID As Integer
    Private m_WICCategoryName As String
    Private m_DietaryAgeCategoryName As String
    Private m_QuestionTypeName As String
    ''' <summary>
    ''' Starts as an empty list, so the getter returns Nothing only if Nothing was assigned. The
    ''' setter stores the caller's list reference, so later changes made through either holder are
    ''' visible to both.
    ''' </summary>
    Private m_NutritionAssessmentQuestionsAnswers As New List(Of UpcNutritionAssessmentAnswer)
    Private m_QuestionChanged As Boolean


#End Region ' End of Member Variables

#Region "Properties"

    Public Property NutritionAssessmentQuestionType As String
        Get
            Return m_NutritionAssessmentQuestionType
        End Get
        Set(value As String)
            m_NutritionAssessmentQuestionType = value
        End Set
    End Property

    Public Property QuestionID As Integer
        Get
            Return m_QuestionID
        End Get
        Set(value As Integer)
            m_QuestionID = value
        End Set
    End Property

    Public Property WICCategoryName As String
        Get
            Return m_WICCategoryName
        End Get
        Set(value As String)
            m_WICCategoryName = value
        End Set
    End Property

    Public Property DietaryAgeCategoryName As String
        Get
            Return m_DietaryAgeCategoryName
        End Get
        Set(value As String)
            m_DietaryAgeCategoryName = value
        End Set
    End Property

    Public Property QuestionTypeName As String
        Get
            Return m_QuestionTypeName
        End Get
        Set(value As String)
            m_QuestionTypeName = value
        End Set
    End Property


    Public Property NutritionAssessmentQuestionsAnswers As List(Of UpcNutritionAssessmentAnswer)
        Get
            Return m_NutritionAssessmentQuestionsAnswers
        End Get
        Set(value As List(Of UpcNutritionAssessmentAnswer))
            m_NutritionAssessmentQuestionsAnswers = value
        End Set
    End Property

    ''' <summary>
    ''' Only stored here. Nothing in this class sets or reads the flag, so callers decide what
    ''' counts as a change and when to reset it.
    ''' </summary>
    Public Property QuestionChanged As Boolean
        Get
            Return m_QuestionChanged
        End Get
        Set(value As Boolean)
            m_QuestionChanged = value
        End Set
    End Property

#End Region
End Class
