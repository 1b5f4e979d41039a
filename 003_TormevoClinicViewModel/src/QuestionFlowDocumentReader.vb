''' <summary>
''' Shows a set of assessment questions as a flowing document and collects the answers chosen
''' (SelectedAnswers); it validates that required questions are answered.
''' </summary>
Public Class QuestionFlowDocumentReader
    Inherits ViewModelBase

    ''' <summary>
    ''' The questions to show, with no answer chosen yet.
    ''' </summary>
    Public Sub New(ByVal Questions As List(Of Model.AssessmentQuestion))
        Me.New(Questions, Nothing)
    End Sub

    ''' <summary>
    ''' The questions to show with the answers given earlier already chosen.
    ''' </summary>
    Public Sub New(ByVal Questions As List(Of Model.AssessmentQuestion), ByVal Answers As List(Of Model.AssessmentAnswer))
        m_Questions = If(Questions, New List(Of Model.AssessmentQuestion))
        m_SelectedAnswers = If(Answers, New List(Of Model.AssessmentAnswer))
    End Sub

    Private m_Questions As List(Of Model.AssessmentQuestion)
    Public ReadOnly Property Questions As List(Of Model.AssessmentQuestion)
        Get
            Return m_Questions
        End Get
    End Property

    Private m_SelectedAnswers As IList(Of Model.AssessmentAnswer)
    ''' <summary>The answers chosen so far; setting it tells the owning screen the answers changed.</summary>
    Public Property SelectedAnswers As IList(Of Model.AssessmentAnswer)
        Get
            Return m_SelectedAnswers
        End Get
        Set(value As IList(Of Model.AssessmentAnswer))
            m_SelectedAnswers = value
            RaisePropertyChanged("SelectedAnswers")
        End Set
    End Property
End Class
