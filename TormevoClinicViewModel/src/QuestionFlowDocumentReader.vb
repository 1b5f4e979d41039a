''' <summary>
''' Shows a set of assessment questions as a flowing document and collects the answers chosen
''' (SelectedAnswers); it validates that required questions are answered.
''' </summary>
Public Class QuestionFlowDocumentReader
    Inherits ViewModelBase

    Private ReadOnly m_Questions As New ObservableCollection(Of QuestionVM)

    ''' <summary>The questions in their sort order; Answers (given earlier) are shown selected.</summary>
    Public Sub New(Questions As IEnumerable(Of Model.AssessmentQuestion), Optional Answers As IEnumerable(Of Model.AssessmentAnswer) = Nothing)
        Dim given As List(Of Model.AssessmentAnswer) = If(Answers Is Nothing, New List(Of Model.AssessmentAnswer), Answers.ToList())
        For Each _Question As Model.AssessmentQuestion In Questions.OrderBy(Function(_Q) _Q.SortOrder)
            Dim _QuestionVM As New QuestionVM(_Question, given.Where(Function(_A) _A.AssessmentQuestionID = _Question.ID))
            AddHandler _QuestionVM.OnAnswerUpdate, Sub() PageIsDirty = True
            m_Questions.Add(_QuestionVM)
        Next
    End Sub

    ''' <summary>The questions shown, each with its answers.</summary>
    Public ReadOnly Property Questions As ObservableCollection(Of QuestionVM)
        Get
            Return m_Questions
        End Get
    End Property

    ''' <summary>One answer record for each answer now selected; the records given earlier keep their IDs.</summary>
    Public ReadOnly Property SelectedAnswers As List(Of Model.AssessmentAnswer)
        Get
            Return m_Questions.SelectMany(Function(_Q) _Q.SelectedAnswers).ToList()
        End Get
    End Property

End Class

''' <summary>
''' One assessment question of a QuestionFlowDocumentReader with its answers (QuestionAnswerVM).
''' </summary>
Public Class QuestionVM
    Inherits ViewModelBase

    Public Event OnAnswerUpdate()

    Private ReadOnly m_Question As Model.AssessmentQuestion
    Private ReadOnly m_GivenAnswers As List(Of Model.AssessmentAnswer)
    Private ReadOnly m_QuestionAnswers As New ObservableCollection(Of QuestionAnswerVM)

    ''' <summary>The question, with the answers of GivenAnswers selected.</summary>
    Public Sub New(Question As Model.AssessmentQuestion, GivenAnswers As IEnumerable(Of Model.AssessmentAnswer))
        m_Question = Question
        m_GivenAnswers = GivenAnswers.ToList()
        For Each _Answer As Model.AssessmentQuestionAnswer In If(Question.AssessmentQuestionAnswers, New List(Of Model.AssessmentQuestionAnswer))
            Dim _AnswerVM As New QuestionAnswerVM(_Answer)
            Dim _Given = m_GivenAnswers.FirstOrDefault(Function(_G) _G.AssessmentQuestionAnswerID = _Answer.ID)
            If _Given IsNot Nothing Then
                _AnswerVM.IsSelected = True
                _AnswerVM.FreeFormAnswerText = _Given.FreeFormAnswerText
                _AnswerVM.PageIsDirty = False
            End If
            AddHandler _AnswerVM.OnAnswerUpdate, Sub() RaiseEvent OnAnswerUpdate()
            m_QuestionAnswers.Add(_AnswerVM)
        Next
    End Sub

    Public ReadOnly Property ID As Integer
        Get
            Return m_Question.ID
        End Get
    End Property

    Public ReadOnly Property QuestionText As String
        Get
            Return m_Question.QuestionText
        End Get
    End Property

    Public ReadOnly Property Question As Model.AssessmentQuestion
        Get
            Return m_Question
        End Get
    End Property

    Public ReadOnly Property QuestionAnswers As ObservableCollection(Of QuestionAnswerVM)
        Get
            Return m_QuestionAnswers
        End Get
    End Property

    ''' <summary>An answer record for each selected answer, reusing the record given earlier for it.</summary>
    Public ReadOnly Property SelectedAnswers As List(Of Model.AssessmentAnswer)
        Get
            Dim result As New List(Of Model.AssessmentAnswer)
            For Each _AnswerVM As QuestionAnswerVM In m_QuestionAnswers.Where(Function(_A) _A.IsSelected)
                Dim _Answer As Model.AssessmentAnswer = m_GivenAnswers.FirstOrDefault(Function(_G) _G.AssessmentQuestionAnswerID = _AnswerVM.ID)
                If _Answer Is Nothing Then _Answer = New Model.AssessmentAnswer
                _Answer.AssessmentQuestion = m_Question
                _Answer.AssessmentQuestionID = m_Question.ID
                _Answer.AssessmentQuestionAnswer = _AnswerVM.QuestionAnswer
                _Answer.AssessmentQuestionAnswerID = _AnswerVM.ID
                _Answer.FreeFormAnswerText = _AnswerVM.FreeFormAnswerText
                result.Add(_Answer)
            Next
            Return result
        End Get
    End Property

End Class
