' Plain data holders for a breast pump issuance question: one class extends
' BreastPumpIssuanceQuestion with display names, an answer list and a change flag, and the other
' pairs an ID with a name. No property here validates, raises change notifications or depends on
' another, so each value is kept exactly as the caller assigned it.
Imports Tormevo.Model
Imports Tormevo.Framework.ViewModels

Public Class BreastPumpIssuanceQuestions
    Inherits BreastPumpIssuanceQuestion

    Private m_BreastPumpIssuanceQuestionType As String
    Private m_QuestionID As Integer
    Private m_WICCategoryName As String
    Private m_DietaryAgeCategoryName As String
    Private m_QuestionTypeName As String
    ''' <summary>
    ''' Starts as an empty list, so the getter returns a usable list until a caller assigns Nothing
    ''' through the setter.
    ''' </summary>
    Private m_BreastPumpIssuanceQuestionsAnswers As New List(Of BreastPumpIssuanceQuestionAnswer)
    ''' <summary>
    ''' Nothing in this class sets this flag; it stays False until a caller assigns it.
    ''' </summary>
    Private m_QuestionChanged As Boolean

    Public Property BreastPumpIssuanceQuestionType() As String
        Get
            Return m_BreastPumpIssuanceQuestionType
        End Get
        Set(ByVal Value As String)
            m_BreastPumpIssuanceQuestionType = Value
        End Set
    End Property

    Public Property QuestionID() As Integer
        Get
            Return m_QuestionID
        End Get
        Set(ByVal Value As Integer)
            m_QuestionID = Value
        End Set
    End Property

    Public Property WICCategoryName() As String
        Get
            Return m_WICCategoryName
        End Get
        Set(ByVal Value As String)
            m_WICCategoryName = Value
        End Set
    End Property

    Public Property DietaryAgeCategoryName() As String
        Get
            Return m_DietaryAgeCategoryName
        End Get
        Set(ByVal Value As String)
            m_DietaryAgeCategoryName = Value
        End Set
    End Property

    Public Property QuestionTypeName() As String
        Get
            Return m_QuestionTypeName
        End Get
        Set(ByVal Value As String)
            m_QuestionTypeName = Value
        End Set
    End Property

    Public Property BreastPumpIssuanceQuestionsAnswers() As List(Of BreastPumpIssuanceQuestionAnswer)
        Get
            Return m_BreastPumpIssuanceQuestionsAnswers
        End Get
        Set(ByVal value As List(Of BreastPumpIssuanceQuestionAnswer))
            ' Replaces the list reference itself, so code still holding the previous list no
            ' longer sees what this question exposes.
            m_BreastPumpIssuanceQuestionsAnswers = value
        End Set
    End Property

    Public Property QuestionChanged() As Boolean
        Get
            Return m_QuestionChanged
        End Get
        Set(ByVal value As Boolean)
            m_QuestionChanged = value
        End Set
    End Property

End Class

Public Class BreastPumpIssuanceType
    ''' <summary>
    ''' Does nothing, so ID starts at 0 and Name at Nothing until they are assigned.
    ''' </summary>
    Public Sub New()
    End Sub

    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Integer)
            m_ID = Value
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property
End Class
