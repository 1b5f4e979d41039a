Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

''' <summary>
''' This ViewModel is used for the UPC's Nutritional Assessment Screen.
''' </summary>
Public Class UpcNutritionalAssessmentVM
    Inherits ViewModelBase
#Region "Declarations"
    Private m_Upc As UPC
    Private m_UpcVM As UpcVM
    Private m_UpcAddEditVM As UpcAddEditVM
    Private m_NutritionAssessmentQuestions As New ObservableCollection(Of UpcNutritionAssessmentQuestionVM)
    Private m_NutritionAssessmentAnswers As New ObservableCollection(Of UpcNutritionAssessmentAnswer)
    Private m_HasNutritionBeenEvaluated As Boolean    'true when VM's Evaluate method has been called, false when new answers have been entered
    Private m_IsNutritionEvaluatedOK As Boolean   'true when number of assessment answers marked as unacceptable is 0/false o/w
    Private m_NutritionalEvaluationText As String    '"The Product passes..." when m_IsNutritionEvaluatedOK is true, o/w "X NA question(s) did not pass."
#End Region
#Region "Properties"
    Public ReadOnly Property UpcBeingProcessed() As UpcVM
        Get
            Return m_UpcVM
        End Get
    End Property
    Public Property NutritionAssessmentQuestions As ObservableCollection(Of UpcNutritionAssessmentQuestionVM)
        Get
            Return m_NutritionAssessmentQuestions
        End Get
        Set(value As ObservableCollection(Of UpcNutritionAssessmentQuestionVM))
            m_NutritionAssessmentQuestions = value
            RaisePropertyChanged("NutritionAssessmentQuestions")
        End Set
    End Property
    Public Property HasNutritionBeenEvaluated As Boolean
        Get
            Return m_HasNutritionBeenEvaluated
        End Get
        Private Set(value As Boolean)
            m_HasNutritionBeenEvaluated = value
            RaisePropertyChanged("HasNutritionBeenEvaluated")
        End Set
    End Property
    Public Property IsNutritionEvaluatedOK As Boolean
        Get
            Return m_IsNutritionEvaluatedOK
        End Get
        Private Set(value As Boolean)
            m_IsNutritionEvaluatedOK = value
            RaisePropertyChanged("IsNutritionEvaluatedOK")
        End Set
    End Property
    Public Property NutritionalEvaluationText As String
        Get
            Return m_NutritionalEvaluationText
        End Get
        Private Set(value As String)
            m_NutritionalEvaluationText = value
            RaisePropertyChanged("NutritionalEvaluationText")
        End Set
    End Property
#End Region
#Region "Construction"
    Public Sub New(upcObj As UPC)
        ' Both constructors require a UPC; the edit VM's UpcModel is used when one is given.
        If upcObj Is Nothing Then Throw New ArgumentNullException("upcObj")
        m_Upc = upcObj

        ListenforErrorChanges = True

        InitializeProperties()

    End Sub
    Public Sub New(upcAddEditVMObj As UpcAddEditVM)
        If upcAddEditVMObj Is Nothing Then Throw New ArgumentNullException("upcAddEditVMObj")
        m_UpcAddEditVM = upcAddEditVMObj
        m_Upc = m_UpcAddEditVM.UpcModel

        ListenforErrorChanges = True

        InitializeProperties()

    End Sub
#End Region
#Region "Commands"
    Public ReadOnly Property PageLoadedCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPageLoaded)
        End Get
    End Property
    Public ReadOnly Property EvaluateCommand() As System.Windows.Input.ICommand
        Get
            ' A new command object is created on every get; it is enabled only while the page
            ' is not read-only.
            Return New RelayCommand(AddressOf Evaluate, Function() Not Me.PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property PriceAssessmentCommand() As System.Windows.Input.ICommand
        Get
            ' Enabled only when the SecurityManager access check passes.
            Return New RelayCommand(AddressOf PriceAssessment, Function(param As Object) SecurityManager.HasAccess(40017, True))
        End Get
    End Property
    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Save)  'Base Vm Item
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)  'Base Vm Item
        End Get
    End Property
#End Region
#Region "Methods"
    Private Sub InitializeProperties()
        m_UpcVM = New UpcVM(m_Upc)

        Dim questions As IList(Of UpcNutritionAssessmentQuestion) = m_Upc.GetNutritionAssessmentQuestions()
        Dim answers As IList(Of UpcNutritionAssessmentAnswer) = m_Upc.GetNutritionAssessmentAnswers()

        ' A null or empty list leaves the collection empty. Evaluate then does nothing and
        ' Save has nothing to write.
        If questions IsNot Nothing AndAlso questions.Count <> 0 Then
            For Each question In questions
                Dim q As New UpcNutritionAssessmentQuestionVM(question)
                m_NutritionAssessmentQuestions.Add(q)
            Next
        End If
        If answers IsNot Nothing AndAlso answers.Count <> 0 Then
            For Each answer In answers
                m_NutritionAssessmentAnswers.Add(answer)
            Next
        End If

    End Sub
    Private Sub OnPageLoaded(ByVal param As Object)
        'Set QA answers and evaluate nutrition OK if have answers;
        'Can't do this in constructor since from within constructor, don't yet have an ID to retrieve answer set

        If Me.m_NutritionAssessmentAnswers.Count > 0 Then   'answers retrieved in constructor, if any
            Dim cnt As Integer = 0
            For i = 0 To m_NutritionAssessmentQuestions.Count - 1
                ' Matches by question ID and takes the first match. A question with no stored
                ' answer keeps its default.
                Dim answerObj = (From _A As UpcNutritionAssessmentAnswer In Me.m_NutritionAssessmentAnswers Where _A.UpcNutritionAssessmentQuestionID = m_NutritionAssessmentQuestions(i).ID).FirstOrDefault()
                If answerObj IsNot Nothing Then
                    m_NutritionAssessmentQuestions(i).Answer = answerObj.AnswerValue
                    cnt += 1
                End If
                ' Loading an answer is not an edit, so each question starts clean.
                m_NutritionAssessmentQuestions(i).PageIsDirty = False
            Next

            'determine if all answers exist and, if so, Evaluate page
            If cnt = m_NutritionAssessmentQuestions.Count Then Evaluate(Nothing)
        End If

        Me.PageIsDirty = False

    End Sub
    ''' <summary>
    ''' Create an answer set object for this UPC using the collection of related answer values (from this UpcNutritionAssessmentVM) to update the UPC object associated with this Upc and save the object to the database.
    ''' </summary>
    ''' <param name="param"></param>
    Private Sub Save(ByVal param As Object)
        ' The page's dirty flag is rebuilt from the question VMs, since answers are edited on
        ' the child VMs.
        Me.PageIsDirty = False
        For Each q As UpcNutritionAssessmentQuestionVM In m_NutritionAssessmentQuestions
            If q.PageIsDirty Then
                Me.PageIsDirty = True
                Exit For
            End If
        Next
        ' Skips only when no question VM is dirty and there is one stored answer per question.
        ' For example, 5 questions with 3 stored answers still saves even with no edits, so
        ' the first save after loading always writes.
        If Me.PageIsDirty = False And m_NutritionAssessmentAnswers.Count = m_NutritionAssessmentQuestions.Count Then Exit Sub   'do nothing if already saved

        ' Call presave validation on this VM and any child VMs
        Me.CheckPreSaveValidation()

        ' Clear existing error messages import to the save context
        Me.ClearValidationErrors("Saving")

        'No more validation necessary, move on to data integrity checks
        If ValidationErrors.Count = 0 Then
            Me.IsValidationErrorSummaryVisible = False

            'add or update if no data integrity errors
            Dim answers As IList(Of UpcNutritionAssessmentAnswer) = New List(Of UpcNutritionAssessmentAnswer)    'cache answers as default collection doesn't allow .Remove method and we want to design for remove in future 
            ' Builds exactly one answer per question, in question order. Existing answer
            ' objects are reused so they update in place, and new ones are linked to m_Upc and
            ' the question model's ID.
            For i = 0 To m_NutritionAssessmentQuestions.Count - 1
                Dim answerObj = (From _A As UpcNutritionAssessmentAnswer In Me.m_NutritionAssessmentAnswers Where _A.UpcNutritionAssessmentQuestionID = m_NutritionAssessmentQuestions(i).ID).FirstOrDefault()
                If answerObj Is Nothing Then  'create and populate a new object
                    answerObj = New UpcNutritionAssessmentAnswer
                    answerObj.UPC = m_Upc  'completes link to parent UPC
                    answerObj.UpcNutritionAssessmentQuestionID = m_NutritionAssessmentQuestions(i).UpcNutritionAssessmentQuestionModel.ID
                End If
                ' This is reached only when no question VM reports a validation error.
                answerObj.AnswerValue = m_NutritionAssessmentQuestions(i).Answer.Value     'update or set answer value
                answers.Add(answerObj)
            Next
            'refresh collection:
            m_NutritionAssessmentAnswers.Clear()
            For Each answer In answers
                m_NutritionAssessmentAnswers.Add(answer)
            Next

            'Save UPC w/ updated/new answer(s)
            If UPC.AddOrUpdateNutritionAssessmentAnswers(m_NutritionAssessmentAnswers) = False Then
                AddValidationError("Saving", StringTable.Upc.ErrorMessages.UpcNutritionAssessmentAnswerSaveError, MessageType.Erratum)
                Me.IsValidationErrorSummaryVisible = True
            Else
                Me.PageIsDirty = False
                For Each q As UpcNutritionAssessmentQuestionVM In m_NutritionAssessmentQuestions
                    q.PageIsDirty = False
                Next
                PostStatusMessage(StringTable.Upc.InformationMessages.NutritionAssessmentAnswersSaveSuccess)

            End If
        Else    'show errors - otherwise saves handled in child VMs
            Me.IsValidationErrorSummaryVisible = True
        End If

    End Sub
    Private Sub Cancel(ByVal param As Object)
        For Each q As UpcNutritionAssessmentQuestionVM In m_NutritionAssessmentQuestions    'use this hook for child VM logic not used here
            If q.PageIsDirty Then
                Me.PageIsDirty = True
                Exit For
            End If
        Next
        ' Returns to the edit VM this screen was opened from. When built from a UPC alone, a
        ' new edit VM is made from it.
        DoNavigate("UpcAddEdit", If((m_UpcAddEditVM IsNot Nothing), m_UpcAddEditVM, New UpcAddEditVM(m_Upc)))
    End Sub
    Private Sub Evaluate(ByVal param As Object)
        CheckPreSaveValidation()

        If ValidationErrors.Count = 0 Then
            Me.IsValidationErrorSummaryVisible = False  'reset summary flag

            Dim count As Integer = Me.m_NutritionAssessmentQuestions.Count
            ' With no questions, none of the evaluation flags or text change.
            If count > 0 Then
                ' Counts the questions whose answers are not acceptable. For example, 2
                ' failures out of 6 format SomeNotPass with 2 and set IsNutritionEvaluatedOK
                ' to False.
                Dim catchCount As Integer
                For Each question In m_NutritionAssessmentQuestions
                    question.Evaluate()
                    If question.IsAnswerAcceptable = False Then catchCount += 1
                Next
                If catchCount = 0 Then
                    NutritionalEvaluationText = StringTable.Upc.InformationMessages.AllPass
                    IsNutritionEvaluatedOK = True
                Else
                    NutritionalEvaluationText = String.Format(StringTable.Upc.InformationMessages.SomeNotPass, catchCount)
                    IsNutritionEvaluatedOK = False
                End If
                ' This flag is only ever set to True in this class.
                HasNutritionBeenEvaluated = True  'set flag
            End If

        Else    'display errors
            Me.IsValidationErrorSummaryVisible = True
            ' Raised again so bindings refresh the error state shown on each question.
            RaisePropertyChanged("NutritionAssessmentQuestions")
        End If

    End Sub
    Private Sub PriceAssessment(ByVal param As Object)
        ' Only validation errors stop navigation. Answers that evaluate as not passing still
        ' save and move on to pricing.
        HasNutritionBeenEvaluated = False  'answers may have changed since the last evaluation
        If Me.m_HasNutritionBeenEvaluated = False Then
            Evaluate(Nothing)
            If ValidationErrors.Count > 0 Then Exit Sub
        End If
        Save(Nothing)
        If ValidationErrors.Count > 0 Then Exit Sub

        ' The pricing VM is given this VM, so it sees the evaluated state and saved answers.
        DoNavigate("UpcPriceAssessment", New UpcPriceAssessmentVM(Me))

    End Sub
    Private Sub DoNavigate(ByVal destination As String, ByVal vmObj As Object)
        ' vmObj must be a ViewModelBase, or CType throws InvalidCastException.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = destination, .ViewModel = CType(vmObj, ViewModelBase)})
    End Sub
#End Region
#Region "Presave Validation"
    Public Overrides ReadOnly Property ValidationErrors() As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            ' Includes this VM's own errors, including "Saving" errors, plus those of every
            ' question. The result is built fresh on each read.
            Dim errors = MyBase.ValidationErrors
            errors = MyBase.ValidationErrors

            'Construct graph and check
            For Each q As UpcNutritionAssessmentQuestionVM In m_NutritionAssessmentQuestions
                errors = errors.Concat(q.ValidationErrors())
            Next

            Return errors
        End Get
    End Property
    Public Overrides Sub CheckPreSaveValidation()
        ' Only the question VMs are checked; this VM adds no pre-save rules of its own.
        For Each q As UpcNutritionAssessmentQuestionVM In m_NutritionAssessmentQuestions
            q.CheckPreSaveValidation()
        Next
    End Sub
#End Region
End Class
