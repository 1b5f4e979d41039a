' Wraps one issuance question-answer model for display and adds selection state and free-form
' text, which are held only in this view model. Checked and CheckedSingleSelection read and write
' the same field, so a change through either one shows in both.
Imports Tormevo.Model

Public Class BreastPumpIssuancQuestionAnswerVM
    Inherits ViewModelBase

#Region " Member Variables "
    Dim m_BreastPumpIssuancQuestionAnswer As BreastPumpIssuanceQuestionAnswer
    Dim m_Checked As Boolean = False
    Dim m_FreeFormAnswerText As String
#End Region

#Region " Constructor "
    Public Sub New(ByVal QuestionAnswer As BreastPumpIssuanceQuestionAnswer)
        m_BreastPumpIssuancQuestionAnswer = QuestionAnswer
    End Sub
    ''' <summary>
    ''' Leaves the wrapped model as Nothing, so AnswerText returns an empty string and
    ''' BreastPumpIssuancQuestionAnswer returns Nothing.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property AnswerText As String
        Get
            Return If(m_BreastPumpIssuancQuestionAnswer IsNot Nothing, m_BreastPumpIssuancQuestionAnswer.AnswerText, String.Empty)

        End Get
    End Property

    Public ReadOnly Property BreastPumpIssuancQuestionAnswer As BreastPumpIssuanceQuestionAnswer
        Get
            Return m_BreastPumpIssuancQuestionAnswer
        End Get
    End Property


    Public Property Checked As Boolean
        Get
            Return m_Checked
        End Get
        Set(ByVal value As Boolean)
            m_Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Shares m_Checked with Checked: setting this to True makes Checked return True as well.
    ''' </summary>
    Public Property CheckedSingleSelection As Boolean
        Get
            Return m_Checked
        End Get
        Set(value As Boolean)
            m_Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Stored only here; nothing in this class copies it into the wrapped answer.
    ''' </summary>
    Public Property FreeFormAnswerText As String
        Get
            Return m_FreeFormAnswerText
        End Get
        Set(value As String)
            m_FreeFormAnswerText = value
        End Set
    End Property
#End Region

End Class
