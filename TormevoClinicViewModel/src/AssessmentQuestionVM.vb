' Wraps one AssessmentQuestion as an expandable group that holds the answer view models
' AssessmentAnswers attaches to it. QuestionText and ID read straight through to the wrapped
' question. IsExpanded is set by the parent's expand-all and collapse-all commands.
Imports Tormevo.Model.ResponseTypes
Imports Tormevo.Model
Imports System

Public Class AssessmentQuestionVM
    Inherits ViewModelBase

#Region "Fields"
    Private m_AssessmentQuestion As AssessmentQuestion
    Private m_AssessmentAnswers As IList(Of AssessmentAnswerVM)
    Private m_IsExpanded As Boolean

#End Region

#Region "Constructor"
    Public Sub New(AssessmentQuestion As AssessmentQuestion)
        m_AssessmentQuestion = AssessmentQuestion
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property AssessmentAnswers As IList(Of AssessmentAnswerVM)
        Get
            ' The list is created on first read, so callers can Add to it without checking for
            ' Nothing.
            If m_AssessmentAnswers Is Nothing Then
                m_AssessmentAnswers = New List(Of AssessmentAnswerVM)
            End If

            Return m_AssessmentAnswers

        End Get
    End Property

    Public ReadOnly Property QuestionText() As String
        Get
            Return m_AssessmentQuestion.QuestionText
        End Get
    End Property

    ''' <summary>
    ''' AssessmentAnswers uses this as the grouping key and matches it against each answer's
    ''' AssessmentQuestionID.
    ''' </summary>
    Public ReadOnly Property ID() As Integer
        Get
            Return m_AssessmentQuestion.ID
        End Get
    End Property

    Public Property IsExpanded As Boolean
        Get
            Return m_IsExpanded
        End Get
        Set(ByVal value As Boolean)
            ' Raising the change lets a bound view expand or collapse this group when the parent
            ' sets it in bulk.
            m_IsExpanded = value
            RaisePropertyChanged("IsExpanded")
        End Set
    End Property

#End Region

End Class
