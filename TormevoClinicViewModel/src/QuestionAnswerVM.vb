''' <summary>
''' Wraps one answer option so a view can bind to it, keeping the checked state and any free-form
''' text consistent with each other. Typing non-empty text checks the option, and unchecking it
''' clears the text. Every change marks the page dirty and raises OnAnswerUpdate, so listeners can
''' re-evaluate the answers. The model-backed properties read through the model passed to the
''' constructor.
''' </summary>
Public Class QuestionAnswerVM
    Inherits ViewModelBase
    Public Event OnAnswerUpdate()

    ''' <summary>
    ''' Stays Nothing when the parameterless constructor is used; the read-only wrappers below then
    ''' fall back to Nothing or False.
    ''' </summary>
    Dim m_QuestionAnswer As Model.AssessmentQuestionAnswer
    Dim m_IsSelected As Boolean
    Dim m_IsActive As Boolean
    Dim m_FreeFormAnswerText As String

    Sub New(ByVal QuestionAnswer As Model.AssessmentQuestionAnswer)
        m_QuestionAnswer = QuestionAnswer
    End Sub
    Sub New()

    End Sub
    Public Property IsActive() As Boolean
        Get
            Return m_IsActive
        End Get
        Set(ByVal value As Boolean)
            m_IsActive = value
            RaisePropertyChanged("IsActive")
        End Set
    End Property

    Public ReadOnly Property ID() As Integer
        Get
            ' Reads the model without a Nothing check, so ID needs the model constructor.
            Return m_QuestionAnswer.ID
        End Get
    End Property

    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsSelected = value
            ' Assigning through the property rather than the field also raises that setter's
            ' OnAnswerUpdate, so unchecking notifies listeners twice.
            If Not value Then
                FreeFormAnswerText = Nothing
            End If
            PageIsDirty = True
            RaiseEvent OnAnswerUpdate()
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

    Public Property FreeFormAnswerText() As String
        Get
            Return m_FreeFormAnswerText
        End Get
        Set(ByVal value As String)
            PageIsDirty = True
            ' IsSelected runs before the text is stored, so the first OnAnswerUpdate sees the old
            ' text. Passing Nothing or empty never selects, which keeps the two setters from
            ' calling each other in a loop.
            If value IsNot Nothing AndAlso Not value = String.Empty Then
                IsSelected = True
            End If
            m_FreeFormAnswerText = value
            RaisePropertyChanged("FreeFormAnswerText")
            RaiseEvent OnAnswerUpdate()
        End Set
    End Property

    Public ReadOnly Property AnswerText() As String
        Get
            Return If(m_QuestionAnswer IsNot Nothing, m_QuestionAnswer.AnswerText, Nothing)
        End Get
    End Property

    Public ReadOnly Property IsFreeForm() As Boolean
        Get
            ' Nothing converts to False for a Boolean result.
            Return If(m_QuestionAnswer IsNot Nothing, m_QuestionAnswer.IsFreeForm, Nothing)
        End Get
    End Property

    Public ReadOnly Property ShowChildrenOnResponse() As Boolean
        Get
            Return If(m_QuestionAnswer IsNot Nothing, m_QuestionAnswer.ShowChildrenOnResponse, Nothing)
        End Get
    End Property

    Public ReadOnly Property QuestionAnswer() As Model.AssessmentQuestionAnswer
        Get
            Return If(m_QuestionAnswer IsNot Nothing, m_QuestionAnswer, Nothing)
        End Get

    End Property
End Class
