' Drives the answer area for a single breast pump issuance question. From the question type it
' decides which input the view shows (radio buttons, check boxes, a text box or a drop-down),
' builds one child view model per possible answer, and restores saved answers onto them. The
' BreastPumpIssuanceAnswers getter later turns the user's choices back into answer records.
' Setting QuestionType is what triggers the rebuild, so the possible answers and any saved answers
' must be assigned before it; assigning them afterwards has no effect until QuestionType is set
' again.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Imports Tormevo.Framework.ViewModels
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

''' <summary>
''' Summary description for BreastPumpIssuanceQuestionAnswerControlVM.
''' </summary>
Public Class BreastPumpIssuanceQuestionAnswerControlVM
    Inherits ViewModelBase

#Region " Data Members "
    ''' <summary>
    ''' Compared with QuestionType.ID, not its name, to choose the free-form path in Initialize,
    ''' while the control-type lookup uses the name, so the two must agree for the text box to bind
    ''' to the placeholder entry.
    ''' </summary>
    Const m_BreastPumpIssuanceQuestionTypeFreeFormText As Integer = 6 'freeform = questiontype 'id 6'

    Private m_QuestionType As QuestionType
    Private m_BreastPumpIssuanceQuestionAnswers As IList(Of BreastPumpIssuanceQuestionAnswer)
    ''' <summary>
    ''' Replaced by a new list on every Initialize rather than cleared, so anything holding the old
    ''' list stops seeing updates.
    ''' </summary>
    Private m_BreastPumpIssuanceQuestionAnswersVM As New List(Of BreastPumpIssuancQuestionAnswerVM)

    ''' <summary>
    ''' Saved answers used only to restore selections during Initialize; the public getter of the
    ''' same name never returns this field.
    ''' </summary>
    Private m_BreastPumpIssuanceAnswers As IList(Of BreastPumpIssuanceAnswer)

    ''' <summary>
    ''' Type-to-control table, parsed on the first Initialize and reused by later calls on the same
    ''' instance.
    ''' </summary>
    Private m_Doc As XmlDocument

    Private m_ShowSingleSelection As Boolean = False
    Private m_ShowMultipleSelection As Boolean = False
    Private m_ShowFreeFormText As Boolean = False
    Private m_ShowDropDownSelection As Boolean = False
    Private m_DropDownQuestionAnswer As BreastPumpIssuanceQuestionAnswer

#End Region

#Region " Properties "
    Public ReadOnly Property ShowSingleSelection() As Boolean
        Get
            Return m_ShowSingleSelection
        End Get
    End Property

    Public ReadOnly Property ShowMultipleSelection() As Boolean
        Get
            Return m_ShowMultipleSelection
        End Get
    End Property

    Public ReadOnly Property ShowFreeFormText() As Boolean
        Get
            Return m_ShowFreeFormText
        End Get
    End Property
    Public ReadOnly Property ShowDropDownSelection() As Boolean
        Get
            Return m_ShowDropDownSelection
        End Get
    End Property

    Public Property QuestionType() As QuestionType
        Get
            Return m_QuestionType
        End Get
        Set(ByVal value As QuestionType)
            ' A Nothing value is ignored and leaves the previous type and list in place; any other
            ' value, even the same one again, rebuilds everything.
            If Not (value Is Nothing) Then
                m_QuestionType = value
                Initialize()
            End If
        End Set
    End Property

    Public Property BreastPumpIssuanceQuestionAnswers() As IList(Of Model.BreastPumpIssuanceQuestionAnswer)
        Get
            Return Me.m_BreastPumpIssuanceQuestionAnswers
        End Get
        Set(ByVal value As IList(Of Model.BreastPumpIssuanceQuestionAnswer))
            Me.m_BreastPumpIssuanceQuestionAnswers = value
        End Set
    End Property

    Public ReadOnly Property BreastPumpIssuanceQuestionAnswersVM() As IList(Of BreastPumpIssuancQuestionAnswerVM)
        Get
            Return Me.m_BreastPumpIssuanceQuestionAnswersVM
        End Get
    End Property
    Public Property FreeFormAnswerText As String
        Get
            If m_BreastPumpIssuanceQuestionAnswersVM.Count > 0 Then
                ' For a free-form question index 0 is the placeholder entry; for other types it is
                ' the first answer after sorting.
                Return m_BreastPumpIssuanceQuestionAnswersVM(0).FreeFormAnswerText
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            ' Assumes at least one entry exists, which Initialize guarantees for the free-form
            ' type.
            m_BreastPumpIssuanceQuestionAnswersVM(0).FreeFormAnswerText = value
            RaisePropertyChanged("FreeFormAnswerText")
        End Set
    End Property

    Public Property DropDownSelection As BreastPumpIssuanceQuestionAnswer
        Get
            Return m_DropDownQuestionAnswer
        End Get
        Set(value As BreastPumpIssuanceQuestionAnswer)
            ' Holds the chosen answer object itself, and the BreastPumpIssuanceAnswers getter
            ' matches it by reference, so it must be one of the objects wrapped by the child list.
            m_DropDownQuestionAnswer = value
            RaisePropertyChanged("DropDownSelection")
        End Set
    End Property
    Public Property BreastPumpIssuanceAnswers() As IList(Of BreastPumpIssuanceAnswer)
        Get
            Dim returnList As New List(Of BreastPumpIssuanceAnswer)
            For Each breastPumpIssuanceQuestionAnswerVM As BreastPumpIssuancQuestionAnswerVM In Me.BreastPumpIssuanceQuestionAnswersVM
                ' An entry becomes an answer when it has non-empty free-form text, is checked, or
                ' wraps the very object held as the drop-down selection. For example, with three
                ' multiple-select options and only the second checked, the result holds one answer
                ' pointing at the second option. With nothing selected the result is an empty
                ' list, never Nothing.
                If (breastPumpIssuanceQuestionAnswerVM.FreeFormAnswerText IsNot Nothing AndAlso breastPumpIssuanceQuestionAnswerVM.FreeFormAnswerText <> String.Empty) Or
                   (breastPumpIssuanceQuestionAnswerVM.Checked) Or (m_DropDownQuestionAnswer IsNot Nothing And m_DropDownQuestionAnswer Is breastPumpIssuanceQuestionAnswerVM.BreastPumpIssuancQuestionAnswer) Then

                    Dim breastPumpIssuanceAnswer As New BreastPumpIssuanceAnswer
                    breastPumpIssuanceAnswer.BreastPumpIssuanceQuestionAnswer = breastPumpIssuanceQuestionAnswerVM.BreastPumpIssuancQuestionAnswer
                    breastPumpIssuanceAnswer.FreeFormAnswerText = breastPumpIssuanceQuestionAnswerVM.FreeFormAnswerText
                    returnList.Add(breastPumpIssuanceAnswer)
                End If
            Next
            Return returnList
        End Get
        Set(ByVal value As IList(Of BreastPumpIssuanceAnswer))
            ' Only stores the saved answers for the next Initialize; it does not touch the
            ' children of the current list.
            Me.m_BreastPumpIssuanceAnswers = value
        End Set
    End Property

#End Region

#Region " Methods "
    Private Sub Initialize()
        If m_Doc Is Nothing Then
            m_Doc = New XmlDocument()
            m_Doc.Load(New StringReader("<?xml version=""1.0"" encoding=""utf-8"" ?>" & _
                                        "<AssessmentQuestionTypes>" & _
                                        "<AssessmentQuestionType Name =""Multiple Choice""><ControlType>RadioButton</ControlType></AssessmentQuestionType >" & _
                                        "<AssessmentQuestionType Name =""Yes/No""><ControlType>RadioButton</ControlType></AssessmentQuestionType>" & _
                                        "<AssessmentQuestionType Name =""True/False""><ControlType>RadioButton</ControlType></AssessmentQuestionType>" & _
                                        "<AssessmentQuestionType Name =""True/False/Unknown""><ControlType>RadioButton</ControlType></AssessmentQuestionType>" & _
                                        "<AssessmentQuestionType Name =""Multiple Select""><ControlType>CheckBox</ControlType></AssessmentQuestionType>" & _
                                        "<AssessmentQuestionType Name =""FreeForm Text""><ControlType>TextBox</ControlType></AssessmentQuestionType>" & _
                                        "<AssessmentQuestionType Name =""DropDown Choice""><ControlType>ComboBox</ControlType></AssessmentQuestionType>" & _
                                        "</AssessmentQuestionTypes>"))
        End If

        Dim root As XmlNode = m_Doc.DocumentElement
        ' The Name attribute must equal the question type's name exactly, including case and
        ' spacing, for a node to be found.
        Dim selectSingleQuestionTypeNode As XmlNode = root.SelectSingleNode("/AssessmentQuestionTypes/AssessmentQuestionType[@Name='" & m_QuestionType.Name & "']")
        Dim controlTypeText As String

        If selectSingleQuestionTypeNode IsNot Nothing Then
            ' Reads the text inside the first child element, which is the ControlType value such
            ' as RadioButton.
            controlTypeText = selectSingleQuestionTypeNode.ChildNodes(0).FirstChild.Value
        Else
            'this question type is not yet supported. assume multiple select questions
            controlTypeText = "CheckBox"
        End If


        ' All four flags are cleared before one is set, so changing from a check-box type to a
        ' text-box type does not leave both shown.
        m_ShowSingleSelection = False
        m_ShowDropDownSelection = False
        m_ShowMultipleSelection = False
        m_ShowFreeFormText = False

        ' Example: a type named Yes/No maps to RadioButton and sets only ShowSingleSelection; a
        ' name absent from the table falls back to CheckBox and sets ShowMultipleSelection.
        Select Case controlTypeText
            Case "RadioButton"
                m_ShowSingleSelection = True
            Case "CheckBox"
                m_ShowMultipleSelection = True
            Case "TextBox"
                m_ShowFreeFormText = True
            Case "ComboBox"
                m_ShowDropDownSelection = True

        End Select

        ' Clear existing list
        m_BreastPumpIssuanceQuestionAnswersVM = New List(Of BreastPumpIssuancQuestionAnswerVM)

        'If answers does not exist (which is the case when question type is free form), 
        ' create VM with a dummy answer to bind to the textbox
        If m_QuestionType.ID = m_BreastPumpIssuanceQuestionTypeFreeFormText Then
            ' The placeholder wraps a new, empty answer object so the text box has something to
            ' bind to; the possible-answer list is not consulted for this type.
            m_BreastPumpIssuanceQuestionAnswersVM.Add(New BreastPumpIssuancQuestionAnswerVM(New BreastPumpIssuanceQuestionAnswer))
        Else
            ' With no possible answers the list stays empty. The entries are then reordered by
            ' SortOrder, an entry without an answer object counting as 0, and ToList produces yet
            ' another new list.
            If m_BreastPumpIssuanceQuestionAnswers IsNot Nothing AndAlso m_BreastPumpIssuanceQuestionAnswers.Count <> 0 Then

                For Each questionAnswer As BreastPumpIssuanceQuestionAnswer In m_BreastPumpIssuanceQuestionAnswers
                    m_BreastPumpIssuanceQuestionAnswersVM.Add(New BreastPumpIssuancQuestionAnswerVM(questionAnswer))
                Next
            End If
        End If
        'Set sorting order
        m_BreastPumpIssuanceQuestionAnswersVM = (From x In m_BreastPumpIssuanceQuestionAnswersVM Order By If(x.BreastPumpIssuancQuestionAnswer Is Nothing, 0, x.BreastPumpIssuancQuestionAnswer.SortOrder)).ToList

        If m_BreastPumpIssuanceAnswers IsNot Nothing AndAlso m_BreastPumpIssuanceAnswers.Count <> 0 Then
            If m_QuestionType.ID = m_BreastPumpIssuanceQuestionTypeFreeFormText Then
                ' Only the first saved answer's text is restored; any further saved answers are
                ' ignored for a free-form question.
                m_BreastPumpIssuanceQuestionAnswersVM(0).FreeFormAnswerText = m_BreastPumpIssuanceAnswers(0).FreeFormAnswerText
            Else
                'for radio button or checkbox type question get check to the appropriate answer
                For Each answer As BreastPumpIssuanceAnswer In m_BreastPumpIssuanceAnswers
                    ' Matches on ID. A stored answer whose ID matches no entry is skipped. For a
                    ' drop-down question this sets DropDownSelection instead of Checked.
                    Dim answerVM As BreastPumpIssuancQuestionAnswerVM = m_BreastPumpIssuanceQuestionAnswersVM.Find(Function(item) item.BreastPumpIssuancQuestionAnswer.ID = answer.BreastPumpIssuanceQuestionAnswer.ID)
                    If answerVM IsNot Nothing Then
                        If m_ShowDropDownSelection Then
                            m_DropDownQuestionAnswer = answerVM.BreastPumpIssuancQuestionAnswer
                        Else
                            answerVM.Checked = True
                        End If
                    End If
                Next
            End If
        End If

        ' Initialize replaced the answer list with a new instance, so these notifications must
        ' come after every change. Without them the view keeps its old list and flags.
        ' DropDownSelection is raised as well.
        RaisePropertyChanged("ShowSingleSelection")
        RaisePropertyChanged("ShowMultipleSelection")
        RaisePropertyChanged("ShowFreeFormText")
        ' Raised because its getter reads from the new list's first entry.
        RaisePropertyChanged("FreeFormAnswerText")
        RaisePropertyChanged("BreastPumpIssuanceQuestionAnswersVM")
        RaisePropertyChanged("ShowDropDownSelection")
        RaisePropertyChanged("DropDownSelection")

    End Sub

#End Region

End Class
