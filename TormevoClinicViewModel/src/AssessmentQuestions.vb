''' <summary>
''' Holds an assessment question for editing as a three-level tree: AssessmentQuestions extends the
''' model's AssessmentQuestion with display names and a change flag, and owns a list of
''' AssessmentQuestionToWICCategory links. Each of those links owns a list of
''' AssessmentQuestionToWICCategoryToDietaryAgeCategory links. Children refer to their parent only
''' by integer ID (AssessmentQuestionID, AssessmentQuestionToWICCategoryID), not by reference, and
''' nothing here keeps those IDs consistent with the list that holds the child. The answers list
''' sits beside the WIC list on the question. Every property is a plain field wrapper that raises no
''' change notification and does no validation.
''' </summary>
Public Class AssessmentQuestions
    Inherits Tormevo.Model.AssessmentQuestion

    ''' <summary>
    ''' A text type value kept separately from QuestionTypeName; nothing in this class links one to
    ''' the other or derives one from the other.
    ''' </summary>
    Private m_AssessmentQuestionType As String
    Public Property AssessmentQuestionType() As String
        Get
            Return Me.m_AssessmentQuestionType
        End Get
        Set(value As String)
            Me.m_AssessmentQuestionType = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0 until set; this class does not derive it from any other member.
    ''' </summary>
    Private m_QuestionID As Integer
    Public Property QuestionID() As Integer
        Get
            Return Me.m_QuestionID
        End Get
        Set(value As Integer)
            Me.m_QuestionID = value
        End Set
    End Property

    ''' <summary>
    ''' Display names are held apart from the IDs stored in the link objects and are never filled
    ''' from them here, so they can disagree with the links after an edit.
    ''' </summary>
    Private m_WICCategoryName As String
    Public Property WICCategoryName() As String
        Get
            Return Me.m_WICCategoryName
        End Get
        Set(value As String)
            Me.m_WICCategoryName = value
        End Set
    End Property

    Private m_DietaryAgeCategoryName As String
    Public Property DietaryAgeCategoryName() As String
        Get
            Return Me.m_DietaryAgeCategoryName
        End Get
        Set(value As String)
            Me.m_DietaryAgeCategoryName = value
        End Set
    End Property

    Private m_QuestionTypeName As String
    Public Property QuestionTypeName() As String
        Get
            Return Me.m_QuestionTypeName
        End Get
        Set(value As String)
            Me.m_QuestionTypeName = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list so items can be added at once; the setter accepts any list,
    ''' including Nothing, which replaces that default.
    ''' </summary>
    Private m_AssessmentQuestionToWICCategory As New List(Of AssessmentQuestionToWICCategory)
    Public Property AssessmentQuestionToWICCategory() As List(Of AssessmentQuestionToWICCategory)
        Get
            Return Me.m_AssessmentQuestionToWICCategory
        End Get
        Set(value As List(Of AssessmentQuestionToWICCategory))
            Me.m_AssessmentQuestionToWICCategory = value
        End Set
    End Property

    ''' <summary>
    ''' Answers are kept as model objects directly, unlike the WIC links, which use the local
    ''' classes below.
    ''' </summary>
    Private m_AssessmentQuestionsAnswers As New List(Of Tormevo.Model.AssessmentQuestionAnswer)
    Public Property AssessmentQuestionsAnswers() As List(Of Tormevo.Model.AssessmentQuestionAnswer)
        Get
            Return Me.m_AssessmentQuestionsAnswers
        End Get
        Set(value As List(Of Tormevo.Model.AssessmentQuestionAnswer))
            Me.m_AssessmentQuestionsAnswers = value
        End Set
    End Property

    ''' <summary>
    ''' Only stored here; no member of this class sets it, so it stays False unless a caller sets it
    ''' after an edit.
    ''' </summary>
    Private m_QuestionChanged As Boolean
    Public Property QuestionChanged() As Boolean
        Get
            Return Me.m_QuestionChanged
        End Get
        Set(value As Boolean)
            Me.m_QuestionChanged = value
        End Set
    End Property

End Class

''' <summary>
''' Link between one question and one WIC category, which carries its own list of dietary age
''' category links.
''' </summary>
Public Class AssessmentQuestionToWICCategory

    ''' <summary>
    ''' Identity of the link row itself, separate from the two foreign IDs below; it is 0 until
    ''' assigned.
    ''' </summary>
    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return Me.m_ID
        End Get
        Set(value As Integer)
            Me.m_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets the related AssessmentQuestion for this object
    ''' </summary>
    Private m_AssessmentQuestionID As Integer
    Public Property AssessmentQuestionID() As Integer
        Get
            Return Me.m_AssessmentQuestionID
        End Get
        Set(value As Integer)
            Me.m_AssessmentQuestionID = value
        End Set
    End Property

    Private m_WICCategoryID As Integer
    Public Property WICCategoryID() As Integer
        Get
            Return Me.m_WICCategoryID
        End Get
        Set(value As Integer)
            Me.m_WICCategoryID = value
        End Set
    End Property

    ''' <summary>
    ''' Starts empty; entries point back to a WIC link by ID, and this list never checks that ID
    ''' against this object's ID.
    ''' </summary>
    Private m_AssessmentQuestionToWICCategoryToDietaryAgeCategory As New List(Of AssessmentQuestionToWICCategoryToDietaryAgeCategory)
    Public Property AssessmentQuestionToWICCategoryToDietaryAgeCategory() As List(Of AssessmentQuestionToWICCategoryToDietaryAgeCategory)
        Get
            Return Me.m_AssessmentQuestionToWICCategoryToDietaryAgeCategory
        End Get
        Set(value As List(Of AssessmentQuestionToWICCategoryToDietaryAgeCategory))
            Me.m_AssessmentQuestionToWICCategoryToDietaryAgeCategory = value
        End Set
    End Property

End Class

''' <summary>
''' Leaf of the tree: ties one WIC category link to one dietary age category, both by integer ID.
''' </summary>
Public Class AssessmentQuestionToWICCategoryToDietaryAgeCategory

    ''' <summary>
    ''' Defaults to 0 until set, like every integer field in these classes.
    ''' </summary>
    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return Me.m_ID
        End Get
        Set(value As Integer)
            Me.m_ID = value
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets the related AssessmentQuestionToWICCategory for this object
    ''' </summary>
    Private m_AssessmentQuestionToWICCategoryID As Integer
    Public Property AssessmentQuestionToWICCategoryID() As Integer
        Get
            Return Me.m_AssessmentQuestionToWICCategoryID
        End Get
        Set(value As Integer)
            Me.m_AssessmentQuestionToWICCategoryID = value
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets the related DietaryAgeCategory for this object
    ''' </summary>
    Private m_DietaryAgeCategoryID As Integer
    Public Property DietaryAgeCategoryID() As Integer
        Get
            Return Me.m_DietaryAgeCategoryID
        End Get
        Set(value As Integer)
            Me.m_DietaryAgeCategoryID = value
        End Set
    End Property

End Class
