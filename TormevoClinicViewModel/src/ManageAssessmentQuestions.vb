Imports System.Collections.ObjectModel

''' <summary>
''' The active assessment questions of one type (for example the vendor questions), in their sort
''' order.
''' </summary>
Public Class ManageAssessmentQuestions
    Inherits ViewModelBase

    ''' <summary>
    ''' The question type is fixed at construction and the questions are loaded only there, so a
    ''' different type needs a new instance.
    ''' </summary>
    Private m_QuestionType As Model.AssessmentQuestionTypeEnum
    Private m_AssessmentQuestions As ObservableCollection(Of Model.AssessmentQuestion)

    Public Sub New(ByVal QuestionType As Model.AssessmentQuestionTypeEnum)
        m_QuestionType = QuestionType
        LoadQuestions()
    End Sub

    Public ReadOnly Property QuestionType As Model.AssessmentQuestionTypeEnum
        Get
            Return m_QuestionType
        End Get
    End Property

    ''' <summary>
    ''' Replacing the whole collection raises PropertyChanged here, while additions and removals
    ''' inside it are reported by the ObservableCollection itself.
    ''' </summary>
    Public Property AssessmentQuestions As ObservableCollection(Of Model.AssessmentQuestion)
        Get
            Return m_AssessmentQuestions
        End Get
        Set(value As ObservableCollection(Of Model.AssessmentQuestion))
            m_AssessmentQuestions = value
            RaisePropertyChanged("AssessmentQuestions")
        End Set
    End Property

    ''' <summary>Loads the active questions of the screen's type.</summary>
    Private Sub LoadQuestions()
        ' All active questions are fetched, then filtered to this type and sorted here. OrderBy is
        ' stable, so sort orders 2, 1, 1 come out as 1, 1, 2, and the tied questions keep their
        ' fetched order.
        AssessmentQuestions = New ObservableCollection(Of Model.AssessmentQuestion)(
            Model.DietaryContact.GetAllActiveAssessmentQuestions().
                Where(Function(_Question) _Question.ctAssessmentQuestionTypeID = m_QuestionType).
                OrderBy(Function(_Question) _Question.SortOrder))
    End Sub

End Class
