' Backs an editing screen for breast pump issuance questions and their answers. Initialize loads
' every question from BreastPumpIssuanceContact, and a text search filters what is listed.
' Selecting a question copies its answers into an editable collection. Selecting an answer first
' compares the pending edit fields with it to set PageIsDirty, then loads its text, sort order and
' product type into those fields. A popup bound to this same instance builds a draft question
' whose type, text and sort order come from the popup's selections; Save, run in the background by
' SaveCommand, sends it and then re-chains every question by sort order.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework


''' <summary>
''' ISavable is met by Validate and Save below; OnSaveThread calls them in that order.
''' </summary>
Public Class ManageBreastPumpIssuanceQuestions

    Inherits ViewModelBase
    Implements ISavable

#Region " Properties "
    ''' <summary>
    ''' The answers shown for the selected question. It is a separate collection from the question's
    ''' own list, built when a question is selected and rebuilt when an answer is deleted. Save
    ''' assigns it back into the selected question, so adds and removals here only reach the
    ''' question at save time.
    ''' </summary>
    Private _BreastPumpIssuanceQuestionAnswers As ObservableCollection(Of BreastPumpIssuanceQuestionAnswer)
    Public Property BreastPumpIssuanceQuestionAnswers As ObservableCollection(Of BreastPumpIssuanceQuestionAnswer)
        Get
            Return _BreastPumpIssuanceQuestionAnswers
        End Get
        Set(value As ObservableCollection(Of BreastPumpIssuanceQuestionAnswer))
            _BreastPumpIssuanceQuestionAnswers = value
            RaisePropertyChanged("BreastPumpIssuanceQuestionAnswers")
        End Set
    End Property

    ''' <summary>
    ''' Choices offered for a sort order. Initialize fills it with 1 to 100 the first time it runs.
    ''' </summary>
    Private _QuestionSortOrder As New List(Of Integer)
    Public Property QuestionSortOrder As List(Of Integer)
        Get
            Return _QuestionSortOrder
        End Get
        Set(value As List(Of Integer))
            _QuestionSortOrder = value
            RaisePropertyChanged("QuestionSortOrder")
        End Set
    End Property


    Private _IsProgramChecked As Boolean
    Public Property IsProgramChecked As Boolean
        Get
            Return _IsProgramChecked
        End Get
        Set(value As Boolean)
            _IsProgramChecked = value
            RaisePropertyChanged("IsProgramChecked")
        End Set
    End Property

    ''' <summary>
    ''' The draft question edited in the add popup. The setters of SelectedNewQuestionType,
    ''' SelectedNewBreastPumpIssuanceType and SelectedQuestionText write straight into it. It is
    ''' Nothing until OnClearQuestionDetail creates it, so that handler must run before those
    ''' setters.
    ''' </summary>
    Private _SelectedNewBreastPumpIssuanceQuestionDetail As BreastPumpIssuanceQuestion
    Public Property SelectedNewBreastPumpIssuanceQuestionDetail As BreastPumpIssuanceQuestion
        Get
            Return _SelectedNewBreastPumpIssuanceQuestionDetail
        End Get
        Set(value As BreastPumpIssuanceQuestion)
            _SelectedNewBreastPumpIssuanceQuestionDetail = value
            RaisePropertyChanged("SelectedNewBreastPumpIssuanceQuestionDetail")
        End Set
    End Property

    Private _SelectedNewQuestionType As Lookup.QuestionType
    Public Property SelectedNewQuestionType As Lookup.QuestionType
        Get
            Return _SelectedNewQuestionType
        End Get
        Set(value As Lookup.QuestionType)
            _SelectedNewQuestionType = value
            ' Setting the type through the property also stamps the draft's QuestionTypeID, so the
            ' draft and the popup selection stay in step.
            _SelectedNewBreastPumpIssuanceQuestionDetail.QuestionTypeID = value.ID
            ' The QuestionType object is matched by Name against the configuration list.
            ' FirstOrDefault leaves it Nothing when no name matches, and ValidateAddQuestion then
            ' reports the type as missing.
            _SelectedNewBreastPumpIssuanceQuestionDetail.QuestionType = Configuration.Current.QuestionTypes.Where(Of Tormevo.Model.Lookup.QuestionType)(Function(_QT) _QT.Name = value.Name).FirstOrDefault
            RaisePropertyChanged("SelectedNewQuestionType")
        End Set
    End Property

    Private _BreastPumpIssuanceTypes As List(Of BreastPumpIssuanceType)
    Public Property BreastPumpIssuanceTypes As List(Of BreastPumpIssuanceType)
        Get
            Return _BreastPumpIssuanceTypes
        End Get
        Set(value As List(Of BreastPumpIssuanceType))
            _BreastPumpIssuanceTypes = value
            RaisePropertyChanged("BreastPumpIssuanceTypes")
        End Set
    End Property

    Private _SelectedNewBreastPumpIssuanceType As BreastPumpIssuanceType
    Public Property SelectedNewBreastPumpIssuanceType As BreastPumpIssuanceType
        Get
            Return _SelectedNewBreastPumpIssuanceType
        End Get
        Set(value As BreastPumpIssuanceType)
            _SelectedNewBreastPumpIssuanceType = value
            ' Like the question-type setter, this writes into the draft's QuestionTypeID and
            ' QuestionType, taking them here from the issuance type's ID and Name.
            _SelectedNewBreastPumpIssuanceQuestionDetail.QuestionTypeID = value.ID
            _SelectedNewBreastPumpIssuanceQuestionDetail.QuestionType = Configuration.Current.QuestionTypes.Where(Of Tormevo.Model.Lookup.QuestionType)(Function(_QT) _QT.Name = value.Name).FirstOrDefault
            ' The draft's sort order becomes one past the highest sort order among loaded
            ' questions with this type ID. For example, existing orders 2, 5 and 3 sort to 2, 3,
            ' 5, so LastOrDefault gives 5 and the draft gets 6. If no question has the ID,
            ' LastOrDefault yields 0 and the draft gets 1.
            _SelectedNewBreastPumpIssuanceQuestionDetail.SortOrder = (From _q In _AllBreastPumpIssuanceQuestions Where _q.QuestionTypeID = value.ID Order By _q.SortOrder Select _q.SortOrder).LastOrDefault + 1
            ' The draft is raised as well so the popup shows the sort order just computed.
            RaisePropertyChanged("SelectedNewBreastPumpIssuanceType", "SelectedNewBreastPumpIssuanceQuestionDetail")
        End Set
    End Property

    Private _ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return _ShowPopup
        End Get
        Set(value As Boolean)
            _ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' OnClearQuestionDetail sets this to the instance itself, so the popup binds to the same view
    ''' model as the main screen.
    ''' </summary>
    Private _AddQuestionPopup As ManageBreastPumpIssuanceQuestions
    Public Property AddQuestionPopup As ManageBreastPumpIssuanceQuestions
        Get
            Return _AddQuestionPopup
        End Get
        Set(value As ManageBreastPumpIssuanceQuestions)
            _AddQuestionPopup = value
            RaisePropertyChanged("AddQuestionPopup")
        End Set
    End Property


    Private _SelectedFollowUpID As Integer
    Public Property SelectedFollowUpID As Integer
        Get
            Return _SelectedFollowUpID
        End Get
        Set(value As Integer)
            _SelectedFollowUpID = value
            RaisePropertyChanged("SelectedFollowUpID")
        End Set
    End Property
    Private _IsChildQuestion As Boolean = False
    Public Property IsChildQuestion As Boolean
        Get
            Return _IsChildQuestion
        End Get
        Set(value As Boolean)
            _IsChildQuestion = value
            RaisePropertyChanged("IsChildQuestion")
        End Set
    End Property
    Private _IsFreeForm As Boolean
    Public Property IsFreeForm As Boolean
        Get
            Return _IsFreeForm
        End Get
        Set(value As Boolean)
            _IsFreeForm = value
            RaisePropertyChanged("IsFreeForm")
        End Set
    End Property

    Private _ShowChildrenOnResponse As Boolean
    Public Property ShowChildrenOnResponse As Boolean
        Get
            Return _ShowChildrenOnResponse
        End Get
        Set(value As Boolean)
            _ShowChildrenOnResponse = value
            RaisePropertyChanged("ShowChildrenOnResponse")
        End Set
    End Property

    ''' <summary>
    ''' Master list of every question as loaded by Initialize. Searches filter from it, new
    ''' questions are appended to it, RecalculateNextQuestion sorts it in place, and Save sends all
    ''' of it.
    ''' </summary>
    Private _AllBreastPumpIssuanceQuestions As List(Of BreastPumpIssuanceQuestion)
    Public Property AllBreastPumpIssuanceQuestions As List(Of BreastPumpIssuanceQuestion)
        Get
            Return _AllBreastPumpIssuanceQuestions
        End Get
        Set(value As List(Of BreastPumpIssuanceQuestion))
            _AllBreastPumpIssuanceQuestions = value
            RaisePropertyChanged("AllBreastPumpIssuanceQuestions")
        End Set
    End Property

    Private _SelectedQuestionType As Lookup.QuestionType
    Public Property SelectedQuestionType As Lookup.QuestionType
        Get
            Return _SelectedQuestionType
        End Get
        Set(value As Lookup.QuestionType)
            _SelectedQuestionType = value
            ' Writes into the currently selected existing question, not the draft, so a type
            ' change reaches that question when it is saved.
            _SelectedBreastPumpIssuanceQuestionDetail.QuestionTypeID = value.ID
            RaisePropertyChanged("SelectedQuestionType")
        End Set
    End Property

    Private _SelectedQuestionText As String
    Public Property SelectedQuestionText As String
        Get
            Return _SelectedQuestionText
        End Get
        Set(value As String)
            _SelectedQuestionText = value
            ' The entered text goes straight into the draft; ValidateAddQuestion checks the
            ' draft's text, not this field.
            _SelectedNewBreastPumpIssuanceQuestionDetail.QuestionText = value
            RaisePropertyChanged("SelectedQuestionText")
        End Set
    End Property

    Private _SelectedBreastPumpType As Model.ProductType
    Public Property SelectedBreastPumpType As Model.ProductType
        Get
            Return _SelectedBreastPumpType
        End Get
        Set(value As Model.ProductType)
            _SelectedBreastPumpType = value

            ' The chosen pump type is written onto the selected answer before the answer hook
            ' runs. That makes the hook's ID comparison find them equal, which is why the dirty
            ' flag is set explicitly after it.
            _SelectedAnswer.ProductType = value
            OnSelectedBreastPumpIssuanceAnswerDetailChanged()
            PageIsDirty = True
            RaisePropertyChanged("SelectedAnswer")
            RaisePropertyChanged("SelectedBreastPumpType")
            RaisePropertyChanged("BreastPumpIssuanceQuestionAnswers")


        End Set
    End Property

    ''' <summary>
    ''' The constructor replaces this with a copy of ConfigurationVM.QuestionTypes. The selection
    ''' hook looks up a question's type here by ID.
    ''' </summary>
    Private _QuestionTypes As New ObservableCollection(Of Lookup.QuestionType)
    Public Property QuestionTypes As ObservableCollection(Of Lookup.QuestionType)
        Get
            Return _QuestionTypes
        End Get
        Set(value As ObservableCollection(Of Lookup.QuestionType))
            _QuestionTypes = value
            RaisePropertyChanged("QuestionTypes")
        End Set
    End Property

    Private _breastPumpIssuanceQuestionType As New List(Of BreastPumpIssuanceType)
    Public Property BreastPumpIssuanceQuestionType As List(Of BreastPumpIssuanceType)
        Get
            Return _breastPumpIssuanceQuestionType
        End Get
        Set(value As List(Of BreastPumpIssuanceType))
            _breastPumpIssuanceQuestionType = value
            RaisePropertyChanged("BreastPumpIssuanceQuestionType")
        End Set
    End Property

    Private _DietaryQuestionList As New ObservableCollection(Of BreastPumpIssuanceQuestion)
    Public Property DietaryQuestionList As ObservableCollection(Of BreastPumpIssuanceQuestion)
        Get
            Return _DietaryQuestionList
        End Get
        Set(value As ObservableCollection(Of BreastPumpIssuanceQuestion))
            _DietaryQuestionList = value
            RaisePropertyChanged("DietaryQuestionList")
        End Set
    End Property


    Private _AnswerSettingsVisible As Boolean
    Public Property AnswerSettingsVisible As Boolean
        Get
            Return _AnswerSettingsVisible
        End Get
        Set(value As Boolean)
            _AnswerSettingsVisible = value
            RaisePropertyChanged("AnswerSettingsVisible")
        End Set
    End Property


    Private _AnswerText As String
    Public Property AnswerText As String
        Get
            Return _AnswerText
        End Get
        Set(value As String)
            _AnswerText = value
            RaisePropertyChanged("AnswerText")
        End Set
    End Property

    Private _SelectedAnswer As BreastPumpIssuanceQuestionAnswer
    Public Property SelectedAnswer As BreastPumpIssuanceQuestionAnswer
        Get
            Return _SelectedAnswer
        End Get
        Set(value As BreastPumpIssuanceQuestionAnswer)
            _SelectedAnswer = value
            OnSelectedBreastPumpIssuanceAnswerDetailChanged()
            RaisePropertyChanged("SelectedAnswer")
        End Set
    End Property

    Private _AnswerList As ObservableCollection(Of BreastPumpIssuanceQuestionAnswer)
    Public Property AnswerList As ObservableCollection(Of BreastPumpIssuanceQuestionAnswer)
        Get
            Return _AnswerList
        End Get
        Set(value As ObservableCollection(Of BreastPumpIssuanceQuestionAnswer))
            _AnswerList = value
            RaisePropertyChanged("AnswerList")
        End Set
    End Property

    Private _IsFamilyTopic As Boolean = True
    Public Property IsFamilyTopic As Boolean
        Get
            Return _IsFamilyTopic
        End Get
        Set(value As Boolean)
            _IsFamilyTopic = value
            RaisePropertyChanged("IsFamilyTopic")
        End Set
    End Property

    Private _SelectedBreastPumpIssuanceQuestionType As BreastPumpIssuanceType
    Public Property SelectedBreastPumpIssuanceQuestionType As BreastPumpIssuanceType
        Get
            Return _SelectedBreastPumpIssuanceQuestionType
        End Get
        Set(value As BreastPumpIssuanceType)
            _SelectedBreastPumpIssuanceQuestionType = value

            If value IsNot Nothing Then
                OnSelectedBreastPumpIssuanceQuestionTypeChanged(value)
            End If
            RaisePropertyChanged("SelectedBreastPumpIssuanceQuestionType")
        End Set
    End Property

    Private _QuestionText As String
    Private _QuestionChanged As Boolean
    Public Property QuestionText As String
        Get
            Return _QuestionText
        End Get
        Set(value As String)
            ' Needed as it's causing error message that is mis leading the user even when they have not changed the value.
            If Me.QuestionText = value = False Then
                ' VB reads the condition as (QuestionText = value) = False, so the field and the
                ' change flag move only when the text differs. For example, setting "Size?" over
                ' "Size?" leaves _QuestionChanged untouched, while the notification below is still
                ' raised.
                _QuestionText = value
                _QuestionChanged = True
            End If
            RaisePropertyChanged("QuestionText")
        End Set
    End Property

    Private _IsNewTopic As Boolean
    Public Property IsNewTopic As Boolean
        Get
            Return _IsNewTopic
        End Get
        Set(value As Boolean)
            _IsNewTopic = value
            RaisePropertyChanged("IsNewTopic")
        End Set
    End Property

    Private _IsActive As Boolean
    Public Property IsActive As Boolean
        Get
            Return _IsActive
        End Get
        Set(value As Boolean)
            _IsActive = value
            RaisePropertyChanged("IsActive")
        End Set
    End Property

    Private _IsBreastPumpIssuanceQuestionsInAddMode As Boolean
    Public Property IsBreastPumpIssuanceQuestionsInAddMode As Boolean
        Get
            Return _IsBreastPumpIssuanceQuestionsInAddMode
        End Get
        Set(value As Boolean)
            _IsBreastPumpIssuanceQuestionsInAddMode = value
            RaisePropertyChanged("IsBreastPumpIssuanceQuestionsInAddMode")
        End Set
    End Property

    ''' <summary>
    ''' The list the view shows. It is rebuilt from the master list by Initialize, OnSearch and
    ''' OnClear, and a newly added question is also appended here.
    ''' </summary>
    Private _FilteredBreastPumpIssuanceQuestions As New ObservableCollection(Of BreastPumpIssuanceQuestion)
    Public Property FilteredBreastPumpIssuanceQuestions As ObservableCollection(Of BreastPumpIssuanceQuestion)
        Get
            Return _FilteredBreastPumpIssuanceQuestions
        End Get
        Set(value As ObservableCollection(Of BreastPumpIssuanceQuestion))
            _FilteredBreastPumpIssuanceQuestions = value
            RaisePropertyChanged("FilteredBreastPumpIssuanceQuestions")
        End Set
    End Property

    Private _BreastPumpIssuanceQuestions As New ObservableCollection(Of BreastPumpIssuanceQuestions)
    Public Property BreastPumpIssuanceQuestions As ObservableCollection(Of BreastPumpIssuanceQuestions)
        Get
            Return _BreastPumpIssuanceQuestions
        End Get
        Set(value As ObservableCollection(Of BreastPumpIssuanceQuestions))
            _BreastPumpIssuanceQuestions = value
            RaisePropertyChanged("BreastPumpIssuanceQuestions")
        End Set
    End Property


    Private _SelectedBreastPumpIssuanceQuestionDetail As BreastPumpIssuanceQuestion
    Public Property SelectedBreastPumpIssuanceQuestionDetail As BreastPumpIssuanceQuestion
        Get
            Return _SelectedBreastPumpIssuanceQuestionDetail
        End Get
        Set(value As BreastPumpIssuanceQuestion)
            ' The field is stored before the hook runs because the hook reads the field rather
            ' than its argument for the type lookup, the text comparison and the answer copy.
            _SelectedBreastPumpIssuanceQuestionDetail = value
            OnSelectedBreastPumpIssuanceQuestionDetailChanged(value)
            RaisePropertyChanged("SelectedBreastPumpIssuanceQuestionDetail")
        End Set
    End Property


    Private _BreastPumpIssuanceQuestionDetails As New ObservableCollection(Of BreastPumpIssuanceQuestion)
    Public Property BreastPumpIssuanceQuestionDetails As ObservableCollection(Of BreastPumpIssuanceQuestion)
        Get
            Return _BreastPumpIssuanceQuestionDetails
        End Get
        Set(value As ObservableCollection(Of BreastPumpIssuanceQuestion))
            _BreastPumpIssuanceQuestionDetails = value
            RaisePropertyChanged("BreastPumpIssuanceQuestionDetails")
        End Set
    End Property

    Private _AnswerSortOrder As Integer
    Public Property AnswerSortOrder As Integer
        Get
            Return _AnswerSortOrder
        End Get
        Set(value As Integer)
            _AnswerSortOrder = value
            RaisePropertyChanged("AnswerSortOrder")
        End Set
    End Property

    Private _SearchSubject As String
    Public Property SearchSubject As String
        Get
            Return _SearchSubject
        End Get
        Set(value As String)
            _SearchSubject = value
            RaisePropertyChanged("SearchSubject")
        End Set
    End Property

    Private _IsFamilyChecked As Boolean
    Public Property IsFamilyChecked As Boolean
        Get
            Return _IsFamilyChecked
        End Get
        Set(value As Boolean)
            _IsFamilyChecked = value
            RaisePropertyChanged("IsFamilyChecked")
        End Set
    End Property

    Private _IsDietaryChecked As Boolean
    Public Property IsDietaryChecked As Boolean
        Get
            Return _IsDietaryChecked
        End Get
        Set(value As Boolean)
            _IsDietaryChecked = value
            RaisePropertyChanged("IsDietaryChecked")
        End Set
    End Property

    ''' <summary>
    ''' The pump product types offered for an answer. The answer hook may append to it or swap an
    ''' entry in it so that the answer's own ProductType instance is present.
    ''' </summary>
    Private _BreastPumpTypes As List(Of Model.ProductType)
    Public Property BreastPumpTypes As List(Of Model.ProductType)
        Get
            Return _BreastPumpTypes
        End Get
        Set(value As List(Of Model.ProductType))
            _BreastPumpTypes = value
        End Set
    End Property

    Private _SelectedWICCategories As New ObservableCollection(Of Object)
    Private _IsDietary As Boolean
    Private _SelectedDietaryQuestion As BreastPumpIssuanceQuestion
    Private _IsInfantChecked As Boolean
    Private _Is0to4MonthsChecked As Boolean
    Private _Is5to8MonthsChecked As Boolean
    Private _Is9to12MonthsChecked As Boolean
    Private _IsChildChecked As Boolean
    Private _IsPregnantChecked As Boolean
    Private _IsBreastfeedingChecked As Boolean
    Private _IsNonBreastfeedingChecked As Boolean
    Private _SortOrder As Integer
    Private _IsShowChild As Boolean
    Private _AnswerChanged As Boolean

    'Answers Details
    Private m_DeletedBreastPumpIssuanceQuestionAnswers As New List(Of BreastPumpIssuanceQuestionAnswer)
    Private _IsBreastPumpIssuanceAnswersInAddMode As Boolean
    ''' <summary>
    ''' Compared with "Add Answer" by HasAnswerChanged and OnAddOrUpdateAnswerDetail; with any other
    ''' value, OnAddOrUpdateAnswerDetail edits the selected answer instead of adding one.
    ''' </summary>
    Private m_AnswerDetailsSaveButtonTitle As String
    Private m_QuestionDetailSaveButtonTitle As String


#End Region



    Public Sub New()
        MyBase.New()
        ' The question types are copied before Initialize runs, so they are in place before any
        ' question can be selected and looked up.
        _QuestionTypes = New ObservableCollection(Of Lookup.QuestionType)(ConfigurationVM.QuestionTypes)
        Initialize()

    End Sub

    Private _AnswerProductType As Model.ProductType

    ''' <summary>
    ''' Save sends the selected question, reloads everything so the list holds the database's
    ''' IDs, relinks the next-question chain, and then sends the whole reloaded list. The
    ''' reload must come before the relinking because the links are built from IDs.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save

        ' Check if there are any answer changes.
        For Each origQuestion As BreastPumpIssuanceQuestion In _AllBreastPumpIssuanceQuestions
            Dim newQuestion As BreastPumpIssuanceQuestion = (From _qu In _FilteredBreastPumpIssuanceQuestions Where _qu.ID = origQuestion.ID).FirstOrDefault
            If newQuestion IsNot Nothing Then
                origQuestion = newQuestion
            End If
        Next


        ' The editable answer collection, including any blank answers added and minus any removed,
        ' becomes the question's answer list for this first send.
        SelectedBreastPumpIssuanceQuestionDetail.BreastPumpIssuanceQuestionAnswers = BreastPumpIssuanceQuestionAnswers

        ' The persistence call takes a list, so the single selected question is wrapped in a
        ' one-item array and converted.
        Dim lstQ As List(Of BreastPumpIssuanceQuestion) = (New BreastPumpIssuanceQuestion() {SelectedBreastPumpIssuanceQuestionDetail}).ToList
        BreastPumpIssuanceQuestion.AddOrUpdateAllBreastPumpIssuanceQuestions(lstQ, m_DeletedBreastPumpIssuanceQuestionAnswers)

        'reload data because database would have now have questions we didn't know about that also need to be updated
        Initialize()

        ' Recalculate the next question paths - the user may have changed a sequence (from add above)
        RecalculateNextQuestion()

        ' The reloaded list now carries database IDs and fresh next-question links. Initialize has
        ' already replaced the deleted-answer list with a new empty one, so this second call
        ' passes no deletions.
        lstQ = _AllBreastPumpIssuanceQuestions
        BreastPumpIssuanceQuestion.AddOrUpdateAllBreastPumpIssuanceQuestions(lstQ, m_DeletedBreastPumpIssuanceQuestionAnswers)

        Return True
    End Function

    ''' <summary>
    ''' Chains questions by sort order: each question's default next ID becomes the ID of the
    ''' question after it, and the last gets Nothing. The sort spans the whole master list, so the
    ''' chain runs across all question types.
    ''' </summary>
    Public Sub RecalculateNextQuestion()
        'loop through all question and make sure they go to the next one in the list - BreastPumpIssuance contact determines how to show them (many times question belong to a follow-up topic)

        _AllBreastPumpIssuanceQuestions.Sort(Function(a, b) a.SortOrder.CompareTo(b.SortOrder))


        ' With one question there is no successor, so that question alone is given Nothing.
        If (_AllBreastPumpIssuanceQuestions.Count > 1) Then
            For i = 0 To _AllBreastPumpIssuanceQuestions.Count - 2
                ' Example: sort orders 1, 2 and 3 with IDs 10, 7 and 12 give the links 10 to 7 and
                ' 7 to 12, and question 12 gets Nothing. List.Sort is not stable, so two questions
                ' with equal sort orders may be linked in either order.
                _AllBreastPumpIssuanceQuestions.Item(i).DefaultNextBreastPumpIssuanceQuestionID = _AllBreastPumpIssuanceQuestions.Item(i + 1).ID
            Next

            _AllBreastPumpIssuanceQuestions.Item(_AllBreastPumpIssuanceQuestions.Count - 1).DefaultNextBreastPumpIssuanceQuestionID = Nothing
        Else
            _AllBreastPumpIssuanceQuestions.Item(0).DefaultNextBreastPumpIssuanceQuestionID = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Nothing here can clear IsValid, so the result is True. The pass replaces every Nothing
    ''' answer text with an empty string across all questions before Save sends them.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        Dim IsValid As Boolean = True

        For Each questionitem As BreastPumpIssuanceQuestion In _AllBreastPumpIssuanceQuestions

            For Each answeritem As BreastPumpIssuanceQuestionAnswer In questionitem.BreastPumpIssuanceQuestionAnswers
                If (IsNothing(answeritem.AnswerText)) Then
                    answeritem.AnswerText = ""
                End If

            Next
        Next

        Return IsValid
    End Function


    ''' <summary>
    ''' Checks the pending answer text before a new answer is added. Earlier validation errors are
    ''' cleared first, so the result reflects only this check.
    ''' </summary>
    Public Function ValidateAddAnswer() As Boolean

        'Reset ValidationErrors 
        Me.ClearAllValidationErrors()

        Dim ErrorCount As Integer = 0

        ' Nothing and an empty string give the same error. Text made only of spaces has a length
        ' above zero and passes.
        If _AnswerText Is Nothing Then
            Me.AddValidationError("AnswerText", "Answer Text is required.", MessageType.Erratum)
            ErrorCount += 1
        ElseIf _AnswerText.Length <= 0 Then
            Me.AddValidationError("AnswerText", "Answer Text is required.", MessageType.Erratum)
            ErrorCount += 1
        End If

        ' The result comes from the base IsValid state, which reflects the errors just added.
        Return Me.IsValid

    End Function

    ''' <summary>
    ''' Checks the draft question in the popup: it must have a resolved type, non-empty text and a
    ''' sort order of at least 1. Earlier errors are cleared first.
    ''' </summary>
    Public Function ValidateAddQuestion() As Boolean

        'Reset ValidationErrors 
        Me.ClearAllValidationErrors()

        Dim ErrorCount As Integer = 0

        ' QuestionType is Nothing when the popup's type selection matched no configured name by
        ' Name.
        If _SelectedNewBreastPumpIssuanceQuestionDetail.QuestionType Is Nothing Then
            Me.AddValidationError("SelectedNewQuestionType", StringTable.BreastPumpIssuance.QuestionTypeRequired, MessageType.Erratum)
            ErrorCount += 1
        End If

        If _SelectedNewBreastPumpIssuanceQuestionDetail.QuestionText Is Nothing Then
            Me.AddValidationError("QuestionText", StringTable.BreastPumpIssuance.QuestionTextRequired, MessageType.Erratum)
            ErrorCount += 1
        ElseIf _SelectedNewBreastPumpIssuanceQuestionDetail.QuestionText.Length <= 0 Then
            Me.AddValidationError("QuestionText", StringTable.BreastPumpIssuance.QuestionTextRequired, MessageType.Erratum)
            ErrorCount += 1
        End If

        ' The draft starts at 1 and the type selection sets 1 or more, so this fires only when the
        ' order is set to 0 or below elsewhere. The error is filed under the QuestionText key.
        If _SelectedNewBreastPumpIssuanceQuestionDetail.SortOrder <= 0 Then
            Me.AddValidationError("QuestionText", StringTable.BreastPumpIssuance.InvalidSortOrder, MessageType.Erratum)
            ErrorCount += 1
        End If

        Return Me.IsValid

    End Function

    ''' <summary>
    ''' Reports pending input only in add mode: non-empty answer text or a positive _SortOrder
    ''' counts as a change. In any other mode it returns False.
    ''' </summary>
    Public Function HasAnswerChanged() As Boolean

        Dim HasChanged As Boolean = False

        If m_AnswerDetailsSaveButtonTitle = "Add Answer" Then

            'Ignore the cateogry as ther's going to always be a defaul one. 
            'ALSO Ignore AnswerType since ther's only one type of Answer type that's displayed by default.

            If _AnswerText IsNot Nothing Then
                If _AnswerText.Length > 0 Then
                    HasChanged = True
                End If
            End If

            If _SortOrder > 0 Then
                HasChanged = True
            End If

        End If

        Return HasChanged

    End Function
    ''' <summary>
    ''' Returns True unconditionally.
    ''' </summary>
    Public Function HasQuestionChanged() As Boolean

        Return True

    End Function

    ''' <summary>
    ''' Reloads the page state from the data layer. It is called by the constructor, by Save between
    ''' its two sends and again after a successful save.
    ''' </summary>
    Private Sub Initialize()
        Me.HelpLink = Help.Manage_Breast_Pump_Issuance_Questions

        'load lookups
        _BreastPumpTypes = Model.ProductType.GetProductTypesByIsBreastPump
        ' A fresh list drops any deletions not yet saved.
        m_DeletedBreastPumpIssuanceQuestionAnswers = New List(Of BreastPumpIssuanceQuestionAnswer)
        _AllBreastPumpIssuanceQuestions = New List(Of BreastPumpIssuanceQuestion)
        _AllBreastPumpIssuanceQuestions = BreastPumpIssuanceContact.GetBreastPumpIssuanceQuestions(False).ToList
        ' The property is set so the view picks up the new collection.
        FilteredBreastPumpIssuanceQuestions = New ObservableCollection(Of BreastPumpIssuanceQuestion)(_AllBreastPumpIssuanceQuestions)

        ' The guard keeps repeated Initialize calls from appending a second run of 1 to 100.
        If _QuestionSortOrder.Count = 0 Then
            For i = 1 To 100
                _QuestionSortOrder.Add(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Background body of a save. It validates, saves, clears the dirty flag, publishes a
    ''' "questions saved" status message and reloads. If validation fails it shows the error summary
    ''' instead.
    ''' </summary>
    Private Sub OnSaveThread(ByVal NavigateTo As Object)

        If Validate() Then

            If Save() Then

                PageIsDirty = False
                IsPageLoading = False

                Dim evt As New StatusMessageEventArgs(StringTable.BreastPumpIssuance.QuestionsSaved, StatusMessageTypeEnum.Informational)

                ' The status message goes through the event aggregator; nothing here navigates.
                EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(evt)
                'navigation handled by event aggregator
                Initialize()

            End If
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

    ''' <summary>
    ''' Marks the page as loading and runs OnSaveThread as an asynchronous task, passing the
    ''' navigation argument along.
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)
        IsPageLoading = True
        StartAsynchronousTasks({New Tuple(Of Action(Of Object), Object)(AddressOf OnSaveThread, NavigateTo)})
    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub


    ''' <summary>
    ''' Rebuilds the shown list from the search text. When the dietary or family filter is checked,
    ''' the search narrows the previously shown list; otherwise it searches the whole master list.
    ''' An empty or missing search text restores every question.
    ''' </summary>
    Private Sub OnSearch(ByVal Param As Object)
        For Each aq As BreastPumpIssuanceQuestion In _AllBreastPumpIssuanceQuestions

            Dim newQuestion As BreastPumpIssuanceQuestion = (From _qu In _FilteredBreastPumpIssuanceQuestions Where _qu.ID = aq.ID).FirstOrDefault
            If newQuestion IsNot Nothing Then
                aq = newQuestion
            End If
        Next
        ' The selected question is replaced through the field, so the selection hook does not run
        ' and the deleted-answer list is kept.
        _SelectedBreastPumpIssuanceQuestionDetail = New BreastPumpIssuanceQuestion()

        ' The previously shown collection is kept so a checked filter can narrow within it after
        ' the shown list is replaced.
        Dim lstPrevious As ObservableCollection(Of BreastPumpIssuanceQuestion) = _FilteredBreastPumpIssuanceQuestions
        _FilteredBreastPumpIssuanceQuestions = New ObservableCollection(Of BreastPumpIssuanceQuestion)
        Dim lst As New List(Of BreastPumpIssuanceQuestion)


        If _SearchSubject IsNot Nothing Then
            If _SearchSubject.Length > 0 Then
                If _IsDietaryChecked Or _IsFamilyChecked Then

                    ' Both sides are upper-cased, so the match ignores case. For example, a search
                    ' for "pump" matches "Breast Pump size?".
                    lst = (From questions In lstPrevious Where questions.QuestionText.ToUpper.Contains(_SearchSubject.ToUpper) Select questions).ToList

                    _FilteredBreastPumpIssuanceQuestions = New ObservableCollection(Of BreastPumpIssuanceQuestion)
                Else
                    lst = (From questions In _AllBreastPumpIssuanceQuestions Where questions.QuestionText.ToUpper.Contains(_SearchSubject.ToUpper) Select questions).ToList
                End If


                For Each question As BreastPumpIssuanceQuestion In lst

                    _FilteredBreastPumpIssuanceQuestions.Add(question)
                Next
            Else
                ' An empty search string restores the full master list, the same as no search at
                ' all.
                _FilteredBreastPumpIssuanceQuestions = New ObservableCollection(Of BreastPumpIssuanceQuestion)(From questions In _AllBreastPumpIssuanceQuestions Select questions)
            End If
        Else
            _FilteredBreastPumpIssuanceQuestions = New ObservableCollection(Of BreastPumpIssuanceQuestion)(From questions In _AllBreastPumpIssuanceQuestions Select questions)
        End If

        RaisePropertyChanged("FilteredBreastPumpIssuanceQuestions", "SelectedBreastPumpIssuanceQuestionDetail")
    End Sub

    ''' <summary>
    ''' Resets the search filters and text and shows every question again. The fields are written
    ''' directly and all changes are raised in one call.
    ''' </summary>
    Private Sub OnClear(ByVal Param As Object)
        _IsFamilyChecked = False
        _IsDietaryChecked = False
        _IsProgramChecked = False
        _SearchSubject = Nothing

        ' A new collection is built so the view sees a new instance.
        _FilteredBreastPumpIssuanceQuestions = New ObservableCollection(Of BreastPumpIssuanceQuestion)(From questions In _AllBreastPumpIssuanceQuestions Select questions)

        RaisePropertyChanged("IsFamilyChecked", "IsDietaryChecked", "SearchSubject", "FilteredBreastPumpIssuanceQuestions", "IsProgramChecked")
    End Sub


    ''' <summary>
    ''' In add mode, appends a validated answer to AnswerList, selects it and clears the text box.
    ''' Otherwise it writes the pending text and sort order into the selected answer. Either way
    ''' AnswerList is rebuilt in ascending sort order.
    ''' </summary>
    Private Sub OnAddOrUpdateAnswerDetail(ByVal Param As Object)

        If m_AnswerDetailsSaveButtonTitle = "Add Answer" Then

            If ValidateAddAnswer() Then

                If _AnswerList Is Nothing Then
                    _AnswerList = New ObservableCollection(Of BreastPumpIssuanceQuestionAnswer)
                End If

                Dim _AnswerDetail As New BreastPumpIssuanceQuestionAnswer()
                _AnswerDetail.IsActive = True
                ' The new answer goes last: with 3 answers it gets sort order 4. _SortOrder keeps
                ' that value, which HasAnswerChanged then reads as a pending change.
                _SortOrder = _AnswerList.Count + 1
                _AnswerDetail.SortOrder = _SortOrder
                _AnswerDetail.AnswerText = _AnswerText
                _AnswerList.Add(_AnswerDetail)
                ' Re-sorting produces a new collection, so the raised AnswerList change hands the
                ' view a new instance.
                _AnswerList = New ObservableCollection(Of BreastPumpIssuanceQuestionAnswer)((From _answers In _AnswerList Order By _answers.SortOrder Ascending))

                ' Selecting through the field skips the answer hook, which would otherwise compare
                ' the old text and mark the page dirty.
                _SelectedAnswer = _AnswerDetail
                _AnswerText = String.Empty
                RaisePropertyChanged("AnswerList", "SelectedAnswer", "AnswerSortOrder")
                PageIsDirty = True
            Else
                IsValidationErrorSummaryVisible = Not (IsValid)
            End If
        Else
            ' Edit path: the pending sort order and text overwrite the selected answer, and the
            ' answer is made active again.
            _SelectedAnswer.IsActive = True
            _SelectedAnswer.SortOrder = _AnswerSortOrder
            _SelectedAnswer.AnswerText = _AnswerText
            Dim _EditedAnswer = _SelectedAnswer
            ' The edited answer is kept aside and reselected because the re-sorted collection is a
            ' new instance.
            _AnswerList = New ObservableCollection(Of BreastPumpIssuanceQuestionAnswer)((From _answers In _AnswerList Order By _answers.SortOrder Ascending))
            _SelectedAnswer = _EditedAnswer
            RaisePropertyChanged("AnswerList", "SelectedAnswer")
        End If

        ClearAllValidationErrors()
    End Sub

    ''' <summary>
    ''' Appends a blank, active answer to the selected question's editable answers and marks the
    ''' page dirty. It does nothing while there is no answer collection or no selected question.
    ''' </summary>
    Private Sub OnClearAnswerDetail(ByVal Param As Object)
        If BreastPumpIssuanceQuestionAnswers Is Nothing OrElse _SelectedBreastPumpIssuanceQuestionDetail Is Nothing Then Return
        Dim _AnswerDetail As New BreastPumpIssuanceQuestionAnswer()
        ' The blank answer goes last: with 2 answers it gets sort order 3. It is tied to the
        ' selected question by its ID, which is 0 for a question not yet saved.
        _AnswerDetail.SortOrder = BreastPumpIssuanceQuestionAnswers.Count + 1
        _AnswerDetail.IsActive = True
        _AnswerDetail.AnswerText = ""
        _AnswerDetail.BreastPumpIssuanceQuestionID = _SelectedBreastPumpIssuanceQuestionDetail.ID
        BreastPumpIssuanceQuestionAnswers.Add(_AnswerDetail)
        PageIsDirty = True
    End Sub
    Private Sub OnCancelPopup(ByVal Param As Object)
        ShowPopup = False
    End Sub

    ''' <summary>
    ''' On No the popup closes and its validation errors are dropped. On Yes nothing changes and the
    ''' popup stays open.
    ''' </summary>
    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
        End If
    End Sub

#Region "   Validate   "


#End Region

#Region " Details Panel Functions and Commands "

    ''' <summary>
    ''' Each command getter builds a new RelayCommand on every read. Save is enabled only while
    ''' PageIsDirty is set.
    ''' </summary>
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(Param) PageIsDirty)
        End Get
    End Property

    Public ReadOnly Property CancelAddBreastPumpIssuanceQuestionCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelPopup)
        End Get
    End Property

    ''' <summary>
    ''' Routes to the same handler as AddOrUpdateQuestionDetailCommand.
    ''' </summary>
    Public ReadOnly Property AddBreastPumpIssuanceQuestionCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddOrUpdateQuestionDetail)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property

    Public ReadOnly Property AddOrUpdateAnswerDetailCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddOrUpdateAnswerDetail)
        End Get
    End Property

    Public ReadOnly Property ClearAnswerDetailCommand() As ICommand
        Get
            ' Adding, opening the add popup and deleting are enabled only while the page is not
            ' read-only.
            Return New RelayCommand(AddressOf OnClearAnswerDetail, Function(Param) PageIsReadOnly = False)
        End Get
    End Property
    Public ReadOnly Property AddOrUpdateQuestionDetailCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddOrUpdateQuestionDetail)
        End Get
    End Property

    Public ReadOnly Property ClearQuestionDetailCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearQuestionDetail, Function(Param) PageIsReadOnly = False)
        End Get
    End Property
    Public ReadOnly Property DeleteSelectedAnswerCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteSelectedAnswerDetail, Function(Param) PageIsReadOnly = False)
        End Get
    End Property

    ''' <summary>
    ''' Validates the draft question. If it passes, the draft joins the master and shown lists, the
    ''' search is cleared, the draft becomes the selected question, the popup closes and the page is
    ''' marked dirty. On failure the error summary is shown and the popup stays open.
    ''' </summary>
    Private Sub OnAddOrUpdateQuestionDetail(ByVal Param As Object)
        ' Add or Update the selected question.
        'Assign the "New question/topic" text inputs to the selected question.

        If ValidateAddQuestion() Then
            ' The draft joins the master list with ID 0, so it is sent on the next save and
            ' re-chained after the reload.
            _AllBreastPumpIssuanceQuestions.Add(_SelectedNewBreastPumpIssuanceQuestionDetail)
            _FilteredBreastPumpIssuanceQuestions.Add(_SelectedNewBreastPumpIssuanceQuestionDetail)
            ' OnClear rebuilds the shown list from the master list, which now holds the draft, so
            ' the new question stays visible once the search is cleared.
            Me.OnClear(Param)

            ' The same ID 6 test as in the selection hook and OnSelectedQuestionTypeChanged
            ' decides whether the answer settings are shown.
            If _SelectedNewBreastPumpIssuanceQuestionDetail.QuestionTypeID = 6 Then
                Me.AnswerSettingsVisible = False
            Else
                Me.AnswerSettingsVisible = True
            End If

            ' The draft is selected through the field, so the selection hook does not copy its
            ' answers or reset the deleted list.
            _SelectedBreastPumpIssuanceQuestionDetail = _SelectedNewBreastPumpIssuanceQuestionDetail
            ' The editable answers are emptied in place. Save later assigns this collection to the
            ' new question, replacing the answers it was seeded with.
            BreastPumpIssuanceQuestionAnswers.Clear()


            ShowPopup = False
            PageIsDirty = True


            RaisePropertyChanged("FilteredBreastPumpIssuanceQuestions", "SelectedBreastPumpIssuanceQuestionDetail")

        Else
            IsValidationErrorSummaryVisible = Not (IsValid)
        End If

    End Sub

    ''' <summary>
    ''' Prepares a fresh draft for the add popup and opens it. The draft gets ID 0, sort order 1,
    ''' active state, empty text and one blank answer, and every popup selection is cleared.
    ''' </summary>
    Private Sub OnClearQuestionDetail(ByVal Param As Object)

        ' Starting a new question discards any answer deletions not yet saved.
        m_DeletedBreastPumpIssuanceQuestionAnswers = New List(Of BreastPumpIssuanceQuestionAnswer)

        _SelectedNewBreastPumpIssuanceQuestionDetail = New BreastPumpIssuanceQuestion()
        _SelectedNewBreastPumpIssuanceQuestionDetail.QuestionText = ""
        AnswerSettingsVisible = True
        _SelectedNewBreastPumpIssuanceQuestionDetail.ID = 0
        _SelectedNewBreastPumpIssuanceQuestionDetail.SortOrder = 1
        _SelectedNewBreastPumpIssuanceQuestionDetail.IsActive = True
        ' The selections are cleared through their fields because their setters read value.ID and
        ' write into the draft.
        _SelectedNewBreastPumpIssuanceType = Nothing
        _SelectedNewQuestionType = Nothing
        _SelectedQuestionText = Nothing

        RaisePropertyChanged("SelectedNewBreastPumpIssuanceType")
        RaisePropertyChanged("SelectedNewQuestionType")
        RaisePropertyChanged("SelectedQuestionText")




        ' The blank answer has sort order 1 and question ID 0 because its question has no ID yet.
        Dim _QuestionAnswerDetail As New BreastPumpIssuanceQuestionAnswer()
        _QuestionAnswerDetail.SortOrder = 1
        _QuestionAnswerDetail.IsActive = True
        _QuestionAnswerDetail.AnswerText = ""
        _QuestionAnswerDetail.BreastPumpIssuanceQuestionID = 0
        BreastPumpIssuanceQuestionAnswers = New ObservableCollection(Of BreastPumpIssuanceQuestionAnswer)
        ' The same answer instance goes into both the draft's own list and the new editable
        ' collection.
        _SelectedNewBreastPumpIssuanceQuestionDetail.BreastPumpIssuanceQuestionAnswers.Add(_QuestionAnswerDetail)
        BreastPumpIssuanceQuestionAnswers.Add(_QuestionAnswerDetail)
        RaisePropertyChanged("SelectedNewBreastPumpIssuanceQuestionDetail")
        ' The popup is this same instance, so its bindings read and write the draft fields above.
        AddQuestionPopup = Me
        'Code for reset the Add topics and question

        AddQuestionPopup.ShowPopup = True
    End Sub

    ''' <summary>
    ''' Asks for a yes/no confirmation; ConfirmDeleteAnswer receives the choice.
    ''' </summary>
    Private Sub OnDeleteSelectedAnswerDetail(ByVal Param As Object)

        Me.ShowMessageBox("Are you sure you want to delete the selected answer?", "Delete Selected Answer", Windows.MessageBoxButton.YesNo, Windows.MessageBoxImage.Question, AddressOf ConfirmDeleteAnswer, True)

    End Sub

    ''' <summary>
    ''' Deletion is soft: the answer is marked inactive and kept in the deleted list that Save
    ''' passes on with the question. That list is reset by Initialize, by selecting another
    ''' question and by opening the add-question popup, so a delete is lost if any of these
    ''' happens before saving. Nothing is deleted while no answer is selected.
    ''' </summary>
    Private Sub ConfirmDeleteAnswer(Args As MessageBoxButtonPressedEventArgs)

        If Args.Result = Windows.MessageBoxResult.Yes AndAlso SelectedAnswer IsNot Nothing Then

            ClearAllValidationErrors()

            SelectedAnswer.IsActive = False

            'Add the delete answer to a delete list
            m_DeletedBreastPumpIssuanceQuestionAnswers.Add(SelectedAnswer)
            _BreastPumpIssuanceQuestionAnswers.Remove(SelectedAnswer)
            _BreastPumpIssuanceQuestionAnswers = New ObservableCollection(Of BreastPumpIssuanceQuestionAnswer)(_BreastPumpIssuanceQuestionAnswers)
            'Simply rasing the property changed will not help as the UI is changed
            RaisePropertyChanged("BreastPumpIssuanceQuestionAnswers")
            PageIsDirty = True

        End If

    End Sub

#End Region

#Region " Property Changes "
    Private Sub ChangeQuestion(ByVal QuestionDetail As BreastPumpIssuanceQuestions)
        RaisePropertyChanged("AnswerList")
    End Sub

    ''' <summary>
    ''' Runs whenever a question is selected through the property. It resets pending deletions,
    ''' resolves the question's type, shows or hides the answer settings, flags a text change,
    ''' copies the question's answers into the editable collection and refreshes the answer fields.
    ''' </summary>
    Private Sub OnSelectedBreastPumpIssuanceQuestionDetailChanged(ByVal QuestionDetail As BreastPumpIssuanceQuestion)
        If QuestionDetail IsNot Nothing Then
            m_DeletedBreastPumpIssuanceQuestionAnswers = New List(Of BreastPumpIssuanceQuestionAnswer)

            ' The type is resolved by ID from the list copied in the constructor and set through
            ' the field, so the SelectedQuestionType setter does not write it back into the
            ' question.
            _SelectedQuestionType = _QuestionTypes.Where(Function(_qt) _qt.ID = _SelectedBreastPumpIssuanceQuestionDetail.QuestionTypeID).FirstOrDefault
            RaisePropertyChanged("SelectedQuestionType")

            If _SelectedQuestionType.ID = 6 Then
                Me.AnswerSettingsVisible = False
            Else
                Me.AnswerSettingsVisible = True
            End If


            If _SelectedBreastPumpIssuanceQuestionDetail IsNot Nothing Then

                'set dirty flag
                If _QuestionText IsNot Nothing Then
                    ' The comparison ignores spaces and case: "Pump Size" against "pumpsize"
                    ' counts as unchanged, while "Pump Sizes" against "Pump Size" marks the page
                    ' dirty.
                    If _QuestionText.Replace(" ", "").ToLower <> _SelectedBreastPumpIssuanceQuestionDetail.QuestionText.Replace(" ", "").ToLower Then
                        PageIsDirty = True
                    End If
                End If


                If _SelectedBreastPumpIssuanceQuestionDetail.BreastPumpIssuanceQuestionAnswers IsNot Nothing Then

                    ' A new collection is built from the question's answers, so adding or removing
                    ' answers on screen does not touch the question's own list until Save assigns
                    ' it.
                    _BreastPumpIssuanceQuestionAnswers = New ObservableCollection(Of BreastPumpIssuanceQuestionAnswer)(_SelectedBreastPumpIssuanceQuestionDetail.BreastPumpIssuanceQuestionAnswers)
                    RaisePropertyChanged("BreastPumpIssuanceQuestionAnswers")
                    ' The answer fields are refreshed against whatever answer is currently
                    ' selected.
                    OnSelectedBreastPumpIssuanceAnswerDetailChanged()
                End If

            End If

            _SelectedFollowUpID = 0

            If _SelectedFollowUpID > 0 Then

                _SelectedDietaryQuestion = _DietaryQuestionList.Where(Function(_quest) _quest.ID = _SelectedFollowUpID).FirstOrDefault
            Else
                _SelectedDietaryQuestion = Nothing
            End If

            RaisePropertyChanged("SelectedDietaryQuestion")
        End If

    End Sub
    Private Sub ChangeAnswerDetail(ByVal AnswerDetail As BreastPumpIssuanceQuestionAnswer)
    End Sub

    ''' <summary>
    ''' Compares the pending edit fields with the selected answer to decide whether the page is
    ''' dirty, then loads the answer's sort order, text and product type into those fields. The
    ''' comparisons must run before the fields are overwritten, or they would always find them
    ''' equal.
    ''' </summary>
    Private Sub OnSelectedBreastPumpIssuanceAnswerDetailChanged()
        If _SelectedAnswer IsNot Nothing Then

            ' Text is compared with spaces removed and case ignored. For example, "Yes Please"
            ' against "yesplease" is unchanged. The check is skipped when either text is missing
            ' or the answer's text is blank.
            If _AnswerText IsNot Nothing Then
                Dim _AnswerText1 = _AnswerText.Replace(" ", "")
                If Not String.IsNullOrWhiteSpace(_SelectedAnswer.AnswerText) Then
                    Dim _AnswerText2 As String = If(_SelectedAnswer.AnswerText.Length > 0, _SelectedAnswer.AnswerText.Replace(" ", ""), _SelectedAnswer.AnswerText)
                    'set dirty flag
                    If _AnswerText1.ToLower <> _AnswerText2.ToLower Then
                        PageIsDirty = True
                    End If
                End If
            End If

            ' A sort order of 0 counts as nothing entered and is not compared.
            If _AnswerSortOrder > 0 Then
                If _AnswerSortOrder <> _SelectedAnswer.SortOrder Then

                    PageIsDirty = True
                End If
            End If

            ' Product types are compared by ID, and only when both sides are set.
            If _SelectedBreastPumpType IsNot Nothing AndAlso _SelectedAnswer.ProductType IsNot Nothing Then
                If _SelectedBreastPumpType.ID <> _SelectedAnswer.ProductType.ID Then
                    PageIsDirty = True

                End If
            End If
            ' From here on the fields hold the selected answer's values, so the next comparison
            ' starts from this answer.
            _AnswerSortOrder = _SelectedAnswer.SortOrder
            _AnswerText = _SelectedAnswer.AnswerText
            If Not IsNothing(_SelectedAnswer.ProductType) Then
                ' The pump type is taken from the offered list by ID, so the selection is an item
                ' of the bound list.
                _SelectedBreastPumpType = _BreastPumpTypes.Where(Function(_BPT) _BPT.ID = _SelectedAnswer.ProductType.ID).FirstOrDefault
            End If

            ' Contains uses the list's equality test. When it misses, the answer's own instance is
            ' swapped in at the index of the entry with the same ID, or appended when no ID
            ' matches. For example, a matching ID at index 2 is replaced at index 2, keeping the
            ' list order.
            If Me.BreastPumpTypes.Contains(_SelectedAnswer.ProductType) = False AndAlso _SelectedAnswer.ProductType IsNot Nothing Then
                Dim intPTIndex As Integer = -1
                For i = 0 To _BreastPumpTypes.Count - 1
                    If _BreastPumpTypes(i).ID = _SelectedAnswer.ProductType.ID Then
                        intPTIndex = i
                        Exit For
                    End If
                Next
                If intPTIndex = -1 Then
                    'No need to remove any items from BreastPump Collections as the record was deleted in the BreastPumpIssuanceUSerControl 

                    _BreastPumpTypes.Add(_SelectedAnswer.ProductType)
                Else
                    ' Removing by ID first keeps a single entry per ID before the answer's
                    ' instance is inserted at the found index.
                    _BreastPumpTypes.RemoveAll(Function(_PT) _PT.ID = _SelectedAnswer.ProductType.ID)
                    _BreastPumpTypes.Insert(intPTIndex, _SelectedAnswer.ProductType)
                End If
            End If
            RaisePropertyChanged("AnswerText")
            RaisePropertyChanged("SelectedBreastPumpType")
            RaisePropertyChanged("ProductType")
        End If
    End Sub

    Private Sub OnSelectedBreastPumpIssuanceQuestionTypeChanged(ByVal _BreastPumpIssuanceType As BreastPumpIssuanceType)
    End Sub

    ''' <summary>
    ''' Hides the answer settings for question type ID 6 and shows them for any other type.
    ''' </summary>
    Private Sub OnSelectedQuestionTypeChanged(ByVal _QuestionType As Lookup.QuestionType)
        If _QuestionType.ID = 6 Then
            Me.AnswerSettingsVisible = False
        Else
            Me.AnswerSettingsVisible = True
        End If
    End Sub


#End Region

End Class

''' <summary>
''' Filtering a list by an element type the caller names (Where(Of T)), as the question screens do.
''' </summary>
Public Module TypedWhereExtensions

    ''' <summary>The items of type T that match.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function Where(Of T)(ByVal Source As IEnumerable, ByVal Predicate As Func(Of T, Boolean)) As IEnumerable(Of T)
        ' OfType skips elements that are not of type T, including Nothing entries, before the
        ' predicate runs. The result is lazy, so the source is read only when the caller
        ' enumerates it.
        Return Source.OfType(Of T)().Where(Predicate)
    End Function

End Module
