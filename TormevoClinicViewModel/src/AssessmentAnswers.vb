' Groups a flat list of assessment answers by question for display, and drives the expand-all and
' collapse-all toolbar state. Setting AssessmentAnswerList rebuilds the question view models. Each
' answer is attached to the AssessmentQuestionVM whose ID matches its AssessmentQuestionID, and a
' new one is created the first time a question is seen. The expand and collapse commands set
' IsExpanded on every grouped question and swap which toolbar button is visible.
Imports Tormevo.Model.ResponseTypes
Imports Tormevo.Model
Imports System.Windows.Input
Imports System

Public Class AssessmentAnswers
    Inherits ViewModelBase

#Region "Fields"
    ''' <summary>
    ''' Starts as an empty list, but the grouping is built only when the setter runs, never from
    ''' this initial value.
    ''' </summary>
    Private m_AssessmentAnswers As New List(Of AssessmentAnswer)
    ''' <summary>
    ''' Stays Nothing until AssessmentAnswerList is first set, which is why the toolbar handlers check it.
    ''' </summary>
    Private m_AssessmentQuestionsVM As List(Of AssessmentQuestionVM)
    Private m_IsExpandAll As Boolean = False
    ''' <summary>
    ''' Initial toolbar state is expand visible and collapse hidden, which matches questions whose
    ''' IsExpanded starts False.
    ''' </summary>
    Private m_IsVisiableExpandAll As Boolean = True
    Private m_IsVisiableCollapseAll As Boolean = False

#End Region

#Region "Properties"
    Public Property AssessmentAnswerList As List(Of AssessmentAnswer)
        Get
            Return m_AssessmentAnswers
        End Get
        Set(value As List(Of AssessmentAnswer))
            m_AssessmentAnswers = value
            ' Assigning a list discards the previous grouping entirely. Changing the returned list
            ' in place does not regroup.
            Initialize()
        End Set
    End Property

    Public ReadOnly Property AssessmentQuestionsVM As IList(Of AssessmentQuestionVM)
        Get
            Return m_AssessmentQuestionsVM
        End Get

    End Property
    Public Property IsExpandAll As Boolean
        Get
            Return m_IsExpandAll
        End Get
        Set(value As Boolean)
            m_IsExpandAll = value
            RaisePropertyChanged("IsExpandAll")
        End Set
    End Property

#Region " IsVisiable Toolbar items "
    Public Property IsVisiableExpandAll As Boolean
        Get
            Return m_IsVisiableExpandAll
        End Get
        Set(value As Boolean)
            m_IsVisiableExpandAll = value
            RaisePropertyChanged("IsVisiableExpandAll")
        End Set
    End Property

    Public Property IsVisiableCollapseAll As Boolean
        Get
            Return m_IsVisiableCollapseAll
        End Get
        Set(value As Boolean)
            m_IsVisiableCollapseAll = value
            RaisePropertyChanged("IsVisiableCollapseAll")
        End Set
    End Property
#End Region

#End Region

#Region "Initialization"

    Private Sub Initialize()


        Dim dietaryContact = New DietaryContact()

        ' A fresh list is built each time, so no groups carry over from an earlier assignment.
        m_AssessmentQuestionsVM = New List(Of AssessmentQuestionVM)()

        For Each answer In m_AssessmentAnswers
            ' The local copy makes the lambda below capture this iteration's answer.
            Dim answer1 = answer
            ' This is a linear search over the groups built so far, and groups keep the order in
            ' which their first answer appears. For example, answers for questions 5, 7, 5 give
            ' two groups: 5 with two answers, then 7.
            Dim assessmentQuestionVM = m_AssessmentQuestionsVM.Find(Function(item) item.ID = answer1.AssessmentQuestionID)
            If assessmentQuestionVM Is Nothing Then
                assessmentQuestionVM = New AssessmentQuestionVM(answer.AssessmentQuestion)
                m_AssessmentQuestionsVM.Add(assessmentQuestionVM)
            End If

            ' Answers keep their input order within each group.
            assessmentQuestionVM.AssessmentAnswers.Add(New AssessmentAnswerVM(answer))

        Next

        ' The grouping is a plain List that raises no change events of its own, so one
        ' notification announces the whole new set.
        RaisePropertyChanged("AssessmentQuestionsVM")

    End Sub

#End Region

#Region "Methods"

#Region "Toolbar Commands"
    ''' <summary>
    ''' Expand all
    ''' </summary>
    Public ReadOnly Property ExpandAllCommand As ICommand
        Get
            ' A new RelayCommand is created on every read of this property.
            Return New RelayCommand(AddressOf OnExpandAll)
        End Get
    End Property
    Public Sub OnExpandAll(ByVal value As Object)

        If m_AssessmentQuestionsVM IsNot Nothing Then
            m_AssessmentQuestionsVM.ForEach(Sub(q) q.IsExpanded = True)

        End If
        ' The toolbar buttons are swapped even when no grouping exists yet.
        IsVisiableCollapseAll = True
        IsVisiableExpandAll = False
    End Sub

    ''' <summary>
    ''' Collapse all
    ''' </summary>
    Public ReadOnly Property CollapseAllCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCollapseAll)
        End Get
    End Property
    Public Sub OnCollapseAll(ByVal value As Object)

        If m_AssessmentQuestionsVM IsNot Nothing Then
            m_AssessmentQuestionsVM.ForEach(Sub(q) q.IsExpanded = False)

        End If
        ' This is the mirror image of OnExpandAll, so the expand button reappears and the collapse
        ' button hides.
        IsVisiableCollapseAll = False
        IsVisiableExpandAll = True
    End Sub

#End Region

#End Region

End Class
