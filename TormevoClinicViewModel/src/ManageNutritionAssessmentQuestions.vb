' A view model for a page that lists nutrition assessment questions, filters them by text and food
' category, and edits one question at a time in a detail form, staging additions and updates in
' memory until Save writes them out. Initialize loads every question from UPC into the master list
' m_AllNutritionAssessmentQuestions, and the grid binds to m_FilteredNutritionAssessmentQuestions,
' which OnSearch, OnClear and Initialize rebuild from that list. Selecting a row copies its fields
' into the form properties; OnAddOrUpdateQuestionDetail validates them and either writes them back
' into the selected question or appends a new one flagged IsAdded. NeedsUpdate marks form edits
' not yet applied, and PageIsDirty marks staged questions, which SaveCommand requires. OnSave runs
' Save on a background task and then reloads through Initialize.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class ManageNutritionAssessmentQuestions
    Inherits ViewModelBase
    Implements ISavable

#Region "Fields"
    ''' <summary>
    ''' Sort-order choices for the question and answer pickers; Initialize appends the values 1 to
    ''' 100 to both lists.
    ''' </summary>
    Private m_QuestionSortOrder As New List(Of Integer)
    Private m_AnswerSortOrder As New List(Of Integer)
#End Region

#Region "Boolean Fields"
    ''' <summary>
    ''' Search flags read by OnSearch and reset to False by OnClear; they have no public property
    ''' here.
    ''' </summary>
    Private m_IsDietaryChecked As Boolean
    Private m_IsFamilyChecked As Boolean
#End Region


#Region "Scalar Properties"

    ''' <summary>
    ''' Label of the add/update button: "Add" after Initialize and OnClearQuestionDetail, "Update"
    ''' once a row is loaded. The setter raises no notification, so
    ''' OnSelectedNutritionAssessmentQuestionDetailChanged and OnClearQuestionDetail raise
    ''' "AddorUpdateText" themselves.
    ''' </summary>
    Private m_AddorUpdateText As String
    Public Property AddorUpdateText As String
        Get
            Return m_AddorUpdateText
        End Get
        Set(ByVal value As String)
            m_AddorUpdateText = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the setters of QuestionText, SelectedSortOrder, SelectedFoodCategory,
    ''' SelectedOperator, AcceptableValue and IsActive to mark form edits not yet applied to a
    ''' question. While True, the grid selection stays put and loading a row is skipped; OnCancel
    ''' applies the pending edit before saving.
    ''' </summary>
    Private m_NeedsUpdate As Boolean
    Public Property NeedsUpdate As Boolean
        Get
            Return m_NeedsUpdate
        End Get
        Set(ByVal value As Boolean)
            m_NeedsUpdate = value
        End Set
    End Property

    ''' <summary>
    ''' True once a grid row has been loaded into the form; OnAddOrUpdateQuestionDetail then writes
    ''' the form back into that question. False means the form builds a new question.
    ''' OnClearQuestionDetail resets it to False.
    ''' </summary>
    Private m_IsAssessmentQuestionInAddMode As Boolean
    Public Property IsAssessmentQuestionInAddMode As Boolean
        Get
            Return m_IsAssessmentQuestionInAddMode
        End Get
        Set(ByVal value As Boolean)
            m_IsAssessmentQuestionInAddMode = value
        End Set
    End Property

    Public Property QuestionSortOrder As List(Of Integer)
        Get
            Return m_QuestionSortOrder
        End Get
        Set(ByVal value As List(Of Integer))
            m_QuestionSortOrder = value
            RaisePropertyChanged("QuestionSortOrder")
        End Set
    End Property

    Public Property AnswerSortOrder As List(Of Integer)
        Get
            Return m_AnswerSortOrder
        End Get
        Set(ByVal value As List(Of Integer))
            m_AnswerSortOrder = value
            RaisePropertyChanged("AnswerSortOrder")
        End Set
    End Property




    Private m_SearchSubject As String
    Public Property SearchSubject As String
        Get
            Return m_SearchSubject
        End Get
        Set(ByVal value As String)
            m_SearchSubject = value
            RaisePropertyChanged("SearchSubject")
        End Set
    End Property

#End Region

#Region "Complex Types"

    Private m_NutritionAssessmentQuestionDetails As New ObservableCollection(Of UpcNutritionAssessmentQuestion)

#Region "SelectedNutritionAssessmentQuestionDetail"

    Private m_SelectedNutritionAssessmentQuestionDetail As UpcNutritionAssessmentQuestion
    ''' <summary>
    ''' Bound to the grid's selected row; the object stored here is the same instance held in the
    ''' master and filtered lists, so edits written to it show in both.
    ''' </summary>
    Public Property SelectedNutritionAssessmentQuestionDetail As UpcNutritionAssessmentQuestion
        Get
            Return m_SelectedNutritionAssessmentQuestionDetail
        End Get
        Set(ByVal value As UpcNutritionAssessmentQuestion)
            ' While NeedsUpdate is set, the question being edited stays selected, so Update writes
            ' the pending edits back to it and not to a row picked meanwhile. In update mode an
            ' emptied grid selection keeps it too, so Update never writes to Nothing.
            If Not NeedsUpdate AndAlso (value IsNot Nothing OrElse Not IsAssessmentQuestionInAddMode) Then m_SelectedNutritionAssessmentQuestionDetail = value
            ' The handler reads the stored field, not value. It returns at once when NeedsUpdate
            ' is True, and when NeedsUpdate is False a non-Nothing value has just been stored
            ' above, so a loaded row is always the one just picked.
            If value IsNot Nothing Then OnSelectedNutritionAssessmentQuestionDetailChanged(value)
            RaisePropertyChanged("SelectedNutritionAssessmentQuestionDetail")
        End Set
    End Property

    Private m_NutritionAssessmentQuestions As New ObservableCollection(Of NutritionAssessmentQuestions)
    ''' <summary>
    ''' The collection the grid shows. OnSearch, OnClear and Initialize replace it with a new
    ''' instance, so each of them raises "FilteredNutritionAssessmentQuestions" for the binding to
    ''' pick up the new collection.
    ''' </summary>
    Private m_FilteredNutritionAssessmentQuestions As New ObservableCollection(Of UpcNutritionAssessmentQuestion)


    Private m_IsNutritionAssessmentQuestionsInAddMode As Boolean
    Private m_IsActive As Boolean
    Private m_IsNewTopic As Boolean

    Private m_QuestionText As String
    Private m_IsFamilyTopic As Boolean = True
    Private m_SelectedWICCategories As New ObservableCollection(Of Object)
    Private m_AnswerText As String
    Private m_AnswerSettingsVisible As Boolean
    Private m_IsChildQuestion As Boolean = False
    Private m_IsDietary As Boolean
    Private m_DietaryQuestionList As New ObservableCollection(Of UpcNutritionAssessmentQuestion)
    Private m_SelectedDietaryQuestion As UpcNutritionAssessmentQuestion

    Private m_IsInfantChecked As Boolean
    Private m_Is0to4MonthsChecked As Boolean
    Private m_Is5to8MonthsChecked As Boolean
    Private m_Is9to12MonthsChecked As Boolean
    Private m_IsChildChecked As Boolean
    Private m_IsPregnantChecked As Boolean
    Private m_IsBreastfeedingChecked As Boolean

    Private m_IsNonBreastfeedingChecked As Boolean

    Private m_NutritionAssessmentQuestionType As New List(Of BreastPumpIssuanceType)
    Private m_QuestionTypes As New ObservableCollection(Of QuestionType)
    Private m_SelectedQuestionType As QuestionType

    Public Property NutritionAssessmentQuestionDetails As ObservableCollection(Of UpcNutritionAssessmentQuestion)
        Get
            Return m_NutritionAssessmentQuestionDetails
        End Get
        Set(ByVal value As ObservableCollection(Of UpcNutritionAssessmentQuestion))
            m_NutritionAssessmentQuestionDetails = value
            RaisePropertyChanged("NutritionAssessmentQuestionDetails")
        End Set
    End Property


    Public Property NutritionAssessmentQuestions As ObservableCollection(Of NutritionAssessmentQuestions)
        Get
            Return m_NutritionAssessmentQuestions
        End Get
        Set(ByVal value As ObservableCollection(Of NutritionAssessmentQuestions))
            m_NutritionAssessmentQuestions = value
            RaisePropertyChanged("NutritionAssessmentQuestions")
        End Set
    End Property

    Public Property FilteredNutritionAssessmentQuestions As ObservableCollection(Of UpcNutritionAssessmentQuestion)
        Get
            Return m_FilteredNutritionAssessmentQuestions
        End Get
        Set(ByVal value As ObservableCollection(Of UpcNutritionAssessmentQuestion))
            m_FilteredNutritionAssessmentQuestions = value
            RaisePropertyChanged("FilteredNutritionAssessmentQuestions")
        End Set
    End Property

    Public Property IsNutritionAssessmentQuestionsInAddMode As Boolean
        Get
            Return m_IsNutritionAssessmentQuestionsInAddMode
        End Get
        Set(ByVal value As Boolean)
            m_IsNutritionAssessmentQuestionsInAddMode = value
            RaisePropertyChanged("IsNutritionAssessmentQuestionsInAddMode")
        End Set
    End Property

    ''' <summary>
    ''' Toggling the active flag counts both as an unapplied form edit and as a page change, so
    ''' SaveCommand is enabled immediately; loading a row sets it through this setter and resets
    ''' both flags afterwards.
    ''' </summary>
    Public Property IsActive As Boolean
        Get
            Return m_IsActive
        End Get
        Set(ByVal value As Boolean)
            m_IsActive = value
            RaisePropertyChanged("IsActive")
            PageIsDirty = True
            NeedsUpdate = True
        End Set
    End Property

    Public Property IsNewTopic As Boolean
        Get
            Return m_IsNewTopic
        End Get
        Set(ByVal value As Boolean)
            m_IsNewTopic = value
            RaisePropertyChanged("IsNewTopic")
        End Set
    End Property

    ''' <summary>
    ''' Each change is validated on the spot, so a missing text error shows while the user types,
    ''' and flags NeedsUpdate.
    ''' </summary>
    Public Property QuestionText As String
        Get
            Return m_QuestionText
        End Get
        Set(ByVal value As String)
            m_QuestionText = value

            NeedsUpdate = True
            Validate("QuestionText")
            RaisePropertyChanged("QuestionText")
        End Set
    End Property

    Public Property IsFamilyTopic As Boolean
        Get
            Return m_IsFamilyTopic
        End Get
        Set(ByVal value As Boolean)
            m_IsFamilyTopic = value
            RaisePropertyChanged("IsFamilyTopic")
        End Set
    End Property


    Public Property AnswerText As String
        Get
            Return m_AnswerText
        End Get
        Set(ByVal value As String)
            m_AnswerText = value
            RaisePropertyChanged("AnswerText")
        End Set
    End Property

    Public Property AnswerSettingsVisible As Boolean
        Get
            Return m_AnswerSettingsVisible
        End Get
        Set(ByVal value As Boolean)
            m_AnswerSettingsVisible = value
            RaisePropertyChanged("AnswerSettingsVisible")
        End Set
    End Property

    Public Property IsChildQuestion As Boolean
        Get
            Return m_IsChildQuestion
        End Get
        Set(ByVal value As Boolean)
            m_IsChildQuestion = value
            RaisePropertyChanged("IsChildQuestion")
        End Set
    End Property

    Public Property DietaryQuestionList As ObservableCollection(Of UpcNutritionAssessmentQuestion)
        Get
            Return m_DietaryQuestionList
        End Get
        Set(ByVal value As ObservableCollection(Of UpcNutritionAssessmentQuestion))
            m_DietaryQuestionList = value
            RaisePropertyChanged("DietaryQuestionList")
        End Set
    End Property

    Public Property NutritionAssessmentQuestionType As List(Of BreastPumpIssuanceType)
        Get
            Return m_NutritionAssessmentQuestionType
        End Get
        Set(ByVal value As List(Of BreastPumpIssuanceType))
            m_NutritionAssessmentQuestionType = value
            RaisePropertyChanged("NutritionAssessmentQuestionType")
        End Set
    End Property

    Public Property SelectedQuestionType As QuestionType
        Get
            Return m_SelectedQuestionType
        End Get
        Set(ByVal value As QuestionType)
            RaisePropertyChanged("SelectedQuestionType")
        End Set
    End Property

    ''' <summary>
    ''' Master list of every question. The IsAdded and IsUpdated flags on its items are the staged
    ''' changes that Save sends and that PageIsDirty is recomputed from.
    ''' </summary>
    Private m_AllNutritionAssessmentQuestions As List(Of UpcNutritionAssessmentQuestion)

    Private m_SortOrder As Integer

    Private m_IsShowChild As Boolean

    Private m_IsFreeForm As Boolean

    Private m_AnswerDetailsSaveButtonTitle As String

    Private m_QuestionDetailSaveButtonTitle As String

    Private m_IsBreastPumpIssuanceAnswersInAddMode As Boolean

    Private m_QuestionChanged As Boolean

    Private m_AnswerChanged As Boolean

    Private m_IsProgramChecked As Boolean

    Public Property IsProgramChecked As Boolean
        Get
            Return m_IsProgramChecked
        End Get
        Set(value As Boolean)
            m_IsProgramChecked = value
            RaisePropertyChanged("IsProgramChecked")
        End Set
    End Property


    Public Property AllNutritionAssessmentQuestions As List(Of UpcNutritionAssessmentQuestion)
        Get
            Return m_AllNutritionAssessmentQuestions
        End Get
        Set(ByVal value As List(Of UpcNutritionAssessmentQuestion))
            m_AllNutritionAssessmentQuestions = value
            RaisePropertyChanged("AllNutritionAssessmentQuestions")
        End Set
    End Property


    Private m_AnswerProductType As ProductType

    Public Property ShowChildrenOnResponse As Boolean
        Get
            Return m_ShowChildrenOnResponse
        End Get
        Set(value As Boolean)
            m_ShowChildrenOnResponse = value
            RaisePropertyChanged("ShowChildrenOnResponse")
        End Set
    End Property

    Public Property IsFreeForm As Boolean
        Get
            Return m_IsFreeForm
        End Get
        Set(value As Boolean)
            m_IsFreeForm = value
            RaisePropertyChanged("IsFreeForm")
        End Set
    End Property


    Private m_ShowChildrenOnResponse As Boolean

    Public Property SelectedFollowUpID As Integer
        Get
            Return m_SelectedFollowUpID
        End Get
        Set(value As Integer)
            m_SelectedFollowUpID = value
            RaisePropertyChanged("SelectedFollowUpID")
        End Set
    End Property

    Private m_SelectedFollowUpID As Integer

    Public Property AddQuestionPopup As ManageNutritionAssessmentQuestions
        Get
            Return m_AddQuestionPopup
        End Get
        Set(ByVal value As ManageNutritionAssessmentQuestions)
            m_AddQuestionPopup = value
            RaisePropertyChanged("AddQuestionPopup")
        End Set
    End Property

    Private m_AddQuestionPopup As ManageNutritionAssessmentQuestions

    ''' <summary>
    ''' CancelConfirmation sets this to False to close the popup after the user discards it.
    ''' </summary>
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_ShowPopup As Boolean

    Private m_SelectedNewBreastPumpIssuanceType As BreastPumpIssuanceType

    Public Property SelectedNewBreastPumpIssuanceType As BreastPumpIssuanceType
        Get
            Return m_SelectedNewBreastPumpIssuanceType
        End Get
        Set(ByVal value As BreastPumpIssuanceType)
            m_SelectedNewBreastPumpIssuanceType = value
            RaisePropertyChanged("SelectedNewBreastPumpIssuanceType","SelectedNewNutritionAssessmentQuestionDetail")
        End Set
    End Property

    Private m_BreastPumpIssuanceTypes As List(Of BreastPumpIssuanceType)

    Public Property BreastPumpIssuanceTypes As List(Of BreastPumpIssuanceType)
        Get
            Return m_BreastPumpIssuanceTypes
        End Get
        Set(ByVal value As List(Of BreastPumpIssuanceType))
            m_BreastPumpIssuanceTypes = value
            RaisePropertyChanged("BreastPumpIssuanceTypes")
        End Set
    End Property

    'SelectedNewQuestionType - for popup
    Private m_SelectedNewQuestionType As QuestionType

    Public Property SelectedNewQuestionType As QuestionType
        Get
            Return m_SelectedNewQuestionType
        End Get
        Set(ByVal value As QuestionType)
            RaisePropertyChanged("SelectedNewQuestionType")
        End Set
    End Property

    ''' <summary>
    ''' Notified also by the SelectedSortOrder and SelectedNewBreastPumpIssuanceType setters, which
    ''' list its name in their RaisePropertyChanged calls.
    ''' </summary>
    Private m_SelectedNewNutritionAssessmentQuestionDetail As UpcNutritionAssessmentQuestion

    Public Property SelectedNewNutritionAssessmentQuestionDetail As UpcNutritionAssessmentQuestion
        Get
            Return m_SelectedNewNutritionAssessmentQuestionDetail
        End Get
        Set(ByVal value As UpcNutritionAssessmentQuestion)
            m_SelectedNewNutritionAssessmentQuestionDetail = value
            RaisePropertyChanged("SelectedNewNutritionAssessmentQuestionDetail")
        End Set
    End Property

    Private m_UpcVM As UpcVM

    Private m_SelectedSortOrder As Integer
    ''' <summary>
    ''' Any change flags NeedsUpdate and rechecks the rule that the order is at least 1; for example
    ''' 0 adds "Enter a valid Sort Order."
    ''' </summary>
    Public Property SelectedSortOrder As Integer
        Get
            Return m_SelectedSortOrder
        End Get
        Set(ByVal value As Integer)
            NeedsUpdate = True
            m_SelectedSortOrder = value
            Validate("SelectedSortOrder")
            RaisePropertyChanged("SelectedSortOrder", "SelectedNewNutritionAssessmentQuestionDetail")
        End Set
    End Property

    Private m_FoodCategories As List(Of FoodCategory)
    ''' <summary>
    ''' Loaded once from FoodCategory.GetAllFoodCategories on first read and cached for the life of
    ''' the view model.
    ''' </summary>
    Public ReadOnly Property FoodCategories As List(Of FoodCategory)
        Get
            If IsNothing(m_FoodCategories) Then
                m_FoodCategories = FoodCategory.GetAllFoodCategories()
            End If
            Return m_FoodCategories
        End Get
    End Property

    Private m_SelectedFoodCategory As FoodCategory
    ''' <summary>
    ''' The setter raises no notification of its own; Validate("SelectedFoodCategory") ends by
    ''' raising the property name, which updates the binding.
    ''' </summary>
    Public Property SelectedFoodCategory As FoodCategory
        Get
            Return m_SelectedFoodCategory
        End Get
        Set(ByVal value As FoodCategory)
            m_SelectedFoodCategory = value
            NeedsUpdate = True
            Validate("SelectedFoodCategory")
        End Set
    End Property

    Private m_SelectedNewFoodCategory As FoodCategory
    ''' <summary>
    ''' Choosing a category proposes the next free sort order for it, based on the questions
    ''' currently in the grid.
    ''' </summary>
    Public Property SelectedNewFoodCategory As FoodCategory
        Get
            Return m_SelectedNewFoodCategory
        End Get
        Set(ByVal value As FoodCategory)
            m_SelectedNewFoodCategory = value
            SelectedNewSortOrder = 1

            If value IsNot Nothing Then
                ' Worked example: filtered questions in the chosen category with sort orders 2, 5
                ' and 3 sort descending to 5 first, so SelectedNewSortOrder becomes 6. Questions
                ' hidden by the current search are not counted.
                Dim existingQuestions As List(Of UpcNutritionAssessmentQuestion) = FilteredNutritionAssessmentQuestions.Where(Function(_FQ) _FQ.FoodCategoryID = value.ID).OrderByDescending(Function(_FQ) _FQ.SortOrder).ToList()
                If existingQuestions IsNot Nothing Then
                    ' An empty match leaves the default of 1 set above.
                    If existingQuestions.Count > 0 Then
                        SelectedNewSortOrder = existingQuestions(0).SortOrder + 1
                    End If
                End If
            End If

            RaisePropertyChanged("SelectedNewFoodCategory", "SelectedNewSortOrder")
        End Set
    End Property

    Private m_SelectedSearchFoodCategory As FoodCategory
    ''' <summary>
    ''' Stored without notification; it takes effect only when OnSearch next runs, and OnClear
    ''' resets it.
    ''' </summary>
    Public Property SelectedSearchFoodCategory As FoodCategory
        Get
            Return m_SelectedSearchFoodCategory
        End Get
        Set(ByVal value As FoodCategory)
            m_SelectedSearchFoodCategory = value
        End Set
    End Property

    Private m_SelectedNewSortOrder As Integer
    ''' <summary>
    ''' The setter raises nothing; SelectedNewFoodCategory raises "SelectedNewSortOrder" after it
    ''' sets this value.
    ''' </summary>
    Public Property SelectedNewSortOrder As Integer
        Get
            Return m_SelectedNewSortOrder
        End Get
        Set(ByVal value As Integer)
            m_SelectedNewSortOrder = value
        End Set
    End Property

    Private m_SelectedOperator As Model.Lookup.Operator
    ''' <summary>
    ''' As with SelectedFoodCategory, the notification comes from Validate, which also re-adds the
    ''' missing operator error when set to Nothing.
    ''' </summary>
    Public Property SelectedOperator As Model.Lookup.Operator
        Get
            Return m_SelectedOperator
        End Get
        Set(ByVal value As Model.Lookup.Operator)
            m_SelectedOperator = value
            NeedsUpdate = True
            Validate("SelectedOperator")
        End Set
    End Property

    Private m_AcceptableValue As Decimal
    ''' <summary>
    ''' Values below 1 fail validation; OnClearQuestionDetail resets this to 0, which the rule
    ''' rejects if the user applies an empty form.
    ''' </summary>
    Public Property AcceptableValue As Decimal
        Get
            Return m_AcceptableValue
        End Get
        Set(ByVal value As Decimal)
            m_AcceptableValue = value
            NeedsUpdate = True
            Validate("AcceptableValue")
        End Set
    End Property

    Private m_SelectedNewQuestionText As String
    Public Property SelectedNewQuestionText As String
        Get
            Return m_SelectedNewQuestionText
        End Get
        Set(ByVal value As String)
            m_SelectedNewQuestionText = value
        End Set
    End Property


    Private m_Operators As List(Of Model.Lookup.Operator)
    ''' <summary>
    ''' Copies Model.Lookup.Operator.Operators into a new list on first read and keeps that list
    ''' afterwards.
    ''' </summary>
    Public ReadOnly Property Operators As List(Of Model.Lookup.Operator)
        Get
            If IsNothing(m_Operators) Then
                m_Operators = Model.Lookup.Operator.Operators.Select(Function(_O) _O).ToList()
            End If
            Return m_Operators
        End Get
    End Property

#End Region
#End Region

    Public Sub New()
        Initialize()
    End Sub

    'Initialize the model collections and properties
    Private Sub Initialize()
        ' Initialize also runs after every successful save, so it reloads the master list from UPC
        ' and rebuilds the grid from it.
        HelpLink = Help.Manage_Nutrition_Assessment_Questions

        m_AllNutritionAssessmentQuestions = UPC.GetAllNutritionAssessmentQuestions.ToList
        'Do a little post processing on the questions live collection

        For Each question As UpcNutritionAssessmentQuestion In m_AllNutritionAssessmentQuestions
            ' Questions that arrive without a FoodCategory object get it resolved from
            ' FoodCategoryID, because loading a row copies .FoodCategory into SelectedFoodCategory
            ' and validation requires it.
            If IsNothing(question.FoodCategory) Then
                question.FoodCategory = FoodCategory.GetFoodCategory(question.FoodCategoryID)
            End If
        Next

        ' The new collection holds the same question objects as the master list, so an edit made
        ' through the grid selection is also seen by Save and the dirty check.
        m_FilteredNutritionAssessmentQuestions = New ObservableCollection(Of UpcNutritionAssessmentQuestion)(m_AllNutritionAssessmentQuestions)
        m_IsNewTopic = True

        ' Needed when Initialize runs after a save, because the view is already bound to the
        ' collection being replaced.
        RaisePropertyChanged("FilteredNutritionAssessmentQuestions")

        '1 - 100 for no particular reason
        For _sortOrderInt As Integer = 1 To 100
            m_QuestionSortOrder.Add(_sortOrderInt)
            m_AnswerSortOrder.Add(_sortOrderInt)
        Next
        ' Fields are set directly, so no setter runs and no notification is raised at this point.
        m_AddorUpdateText = "Add"
        m_IsAssessmentQuestionInAddMode = False
    End Sub

    ''' <summary>
    ''' Runs on the task started by OnSave. After a successful save it clears PageIsDirty and the
    ''' loading state, shows a status message through the event aggregator and reloads the data with
    ''' Initialize.
    ''' </summary>
    Private Sub OnSaveThread(ByVal NavigateTo As Object)
        If (Validate()) Then
            If (Save()) Then
                PageIsDirty = False
                IsPageLoading = False
                Dim args As New StatusMessageEventArgs("Nutrition Assessment Questions successfully saved.", StatusMessageTypeEnum.Informational)
                EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent)().Publish(args)
                Initialize()
            End If
        Else
            ' Shows the validation summary when the pre-save check fails.
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Sets the loading state before handing OnSaveThread and its argument to
    ''' StartAsynchronousTasks; OnSaveThread clears it after a successful save.
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)

        IsPageLoading = True
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnSaveThread, NavigateTo))
    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        ' Asks before leaving when there are unapplied form edits or staged questions. "No"
        ' discards the changes and navigates back; "Yes" keeps the changes and saves them.
        If PageIsDirty OrElse NeedsUpdate Then
            ShowMessageBox(StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayAndSaveChangesMessage, StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayAndSaveChangesMessageTitle,
                                             MessageBoxButton.YesNo, MessageBoxImage.Question, Sub(Args)
                                                                                                   If Args.Result = MessageBoxResult.No Then
                                                                                                       'Go ahead and navigate away and discard the changes
                                                                                                       ClearAllValidationErrors()
                                                                                                       PageIsDirty = False
                                                                                                       EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
                                                                                                       Return
                                                                                                   Else
                                                                                                       ' The pending form edit is applied first so the
                                                                                                       ' question it stages is flagged before Save walks
                                                                                                       ' the master list for IsAdded and IsUpdated items.
                                                                                                       If NeedsUpdate Then
                                                                                                           OnAddOrUpdateQuestionDetail(Nothing)
                                                                                                       End If
                                                                                                       OnSave(New Object)
                                                                                                   End If
                                                                                               End Sub, True)
        Else
            ' With nothing pending, errors are cleared and the page navigates back without
            ' prompting.
            ClearAllValidationErrors()
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
        End If
    End Sub

    Private Sub OnSearch(ByVal Param As Object)

        Dim filteredResults As List(Of UpcNutritionAssessmentQuestion)

        For Each _qu In m_AllNutritionAssessmentQuestions
            If Not IsNothing(_qu) Then
                Dim existingQuestion = m_FilteredNutritionAssessmentQuestions.Where(Function(_Q) _Q.ID = _qu.ID).FirstOrDefault()
                'Should always use .FirstOrDefault() - especially when working with the database.
                If Not IsNothing(existingQuestion) Then
                    _qu = existingQuestion
                End If
            End If
        Next

        m_FilteredNutritionAssessmentQuestions = New ObservableCollection(Of UpcNutritionAssessmentQuestion)
        filteredResults = New List(Of UpcNutritionAssessmentQuestion)

        ' Empty or Nothing search text restores the full master list in the branch below;
        ' otherwise only matching questions are kept.
        If Not m_SearchSubject Is Nothing AndAlso m_SearchSubject.Length > 0 Then
            If m_IsDietaryChecked = True Or m_IsFamilyChecked = True Then
                filteredResults = (From questions In m_FilteredNutritionAssessmentQuestions Where
                                       questions.QuestionText.ToUpper.Contains(m_SearchSubject.ToUpper) Select questions).ToList()
                m_FilteredNutritionAssessmentQuestions = New ObservableCollection(Of UpcNutritionAssessmentQuestion)

            Else
                ' Case-insensitive match by upper-casing both sides; for example a search for
                ' "milk" keeps a question whose text contains "Milk".
                filteredResults = (From questions In m_AllNutritionAssessmentQuestions Where
                                       questions.QuestionText.ToUpper.Contains(m_SearchSubject.ToUpper) Select questions).ToList
            End If
            For Each nutritionAssessmentQuestion In filteredResults
                m_FilteredNutritionAssessmentQuestions.Add(nutritionAssessmentQuestion)
            Next
        Else
            m_FilteredNutritionAssessmentQuestions = New ObservableCollection(Of UpcNutritionAssessmentQuestion)(
                (From questions In m_AllNutritionAssessmentQuestions Select questions).ToList())
        End If


        ' The category filter narrows whatever the text search left, matching on FoodCategoryID.
        If Not SelectedSearchFoodCategory Is Nothing Then
            Dim filteredByFoodCategory = (From _Q In m_FilteredNutritionAssessmentQuestions Where _Q.FoodCategoryID = SelectedSearchFoodCategory.ID).ToList()
            m_FilteredNutritionAssessmentQuestions.Clear()
            For Each _Q In filteredByFoodCategory
                m_FilteredNutritionAssessmentQuestions.Add(_Q)
            Next
        End If

        ' An empty result also resets the detail form through OnClearQuestionDetail.
        If Not IsNothing(m_FilteredNutritionAssessmentQuestions) AndAlso m_FilteredNutritionAssessmentQuestions.Count = 0 Then
            OnClearQuestionDetail(Nothing)
        End If

        ' Raised because the grid's collection was replaced above.
        RaisePropertyChanged("FilteredNutritionAssessmentQuestions")
    End Sub

    Private Sub OnCancelPopup(ByVal Param As Object)
        ' YesNoCancel prompt; CancelConfirmation receives the pressed button.
        ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel",
                       MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf CancelConfirmation, False)
    End Sub

    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' "No" discards popup edits and closes it; "Cancel" matches neither branch and, like
        ' "Yes", leaves the popup open as it is.
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            ShowPopup = False
            'cancel
        ElseIf e.Result = MessageBoxResult.Yes Then
            'just close the messagebox and leave everything as it is
        End If
    End Sub

    Private Sub OnAddOrUpdateQuestionDetail(ByVal Param As Object)
        ' The whole form is checked first; on failure nothing is staged and only the error summary
        ' is shown.
        If ValidateAddQuestion() Then

            'add to list
            If IsAssessmentQuestionInAddMode = True Then
                ' Update path: the form is written into the question loaded from the grid, the
                ' same object held in both lists, and flagged IsUpdated so Save sends it.
                With m_SelectedNutritionAssessmentQuestionDetail
                    .FoodCategory = SelectedFoodCategory
                    .FoodCategoryID = SelectedFoodCategory.ID
                    .SortOrder = SelectedSortOrder
                    .AcceptableValueOperator = SelectedOperator
                    ' ValidateAddQuestion has already rejected a missing category or operator, so
                    ' these .ID reads have an object.
                    .ctOperatorID = .AcceptableValueOperator.ID
                    .AcceptableValue = AcceptableValue
                    .QuestionText = QuestionText
                    .IsActive = IsActive
                    .IsUpdated = True
                    .IsAdded = False
                End With

                RaisePropertyChanged("SelectedNutritionAssessmentQuestionDetail")
            Else
                ' Add path: a new question is built from the form, always marked active and
                ' flagged IsAdded, then appended to both lists.
                Dim _newQuestion As New UpcNutritionAssessmentQuestion

                With _newQuestion
                    .FoodCategory = SelectedFoodCategory
                    .FoodCategoryID = .FoodCategory.ID
                    .SortOrder = SelectedSortOrder
                    .AcceptableValueOperator = SelectedOperator
                    .ctOperatorID = .AcceptableValueOperator.ID
                    .AcceptableValue = AcceptableValue
                    .QuestionText = QuestionText
                    .IsActive = True
                    .IsUpdated = False
                    .IsAdded = True
                End With
                NeedsUpdate = False
                m_AllNutritionAssessmentQuestions.Add(_newQuestion)
                m_FilteredNutritionAssessmentQuestions.Add(_newQuestion)
            End If

            ' OnSearch then rebuilds the grid from the master list, so a new question stays listed
            ' only if it matches the current search text and category.
            OnSearch(Param)

            ' The form is emptied after the change is staged, leaving nothing pending.
            OnClearQuestionDetail(Param)

            RaisePropertyChanged("FilteredNutritionAssessmentQuestions")
            RaisePropertyChanged("SelectedNutritionAssessmentQuestionDetail")

            ' This comes after OnClearQuestionDetail, which clears PageIsDirty when no question is
            ' added or updated. In this order the page stays dirty, so SaveCommand is enabled.
            PageIsDirty = True
            NeedsUpdate = False
        Else
            IsValidationErrorSummaryVisible = Not IsValid
        End If

    End Sub

    ''' <summary>
    ''' Backing fields are written directly so no setter flags NeedsUpdate, marks the page dirty or
    ''' runs per-field validation; a single RaisePropertyChanged call then notifies all of them.
    ''' </summary>
    Private Sub OnClearQuestionDetail(ByVal param As Object)
        m_IsActive = False
        m_SelectedFoodCategory = Nothing
        m_SelectedSortOrder = 1
        m_QuestionText = ""
        m_SelectedOperator = Nothing
        ' Nothing assigned to a Decimal field gives 0.
        m_AcceptableValue = Nothing
        m_IsAssessmentQuestionInAddMode = False
        m_NeedsUpdate = False
        IsNewTopic = True
        m_AddorUpdateText = "Add"

        RaisePropertyChanged("IsActive", "QuestionText", "IsAssessmentQuestionInAddMode", "SelectedFoodCategory", "SelectedOperator", "AcceptableValue", "AddorUpdateText", "SelectedSortOrder", "NeedsUpdate")
        ' The add-mode and update flags were cleared above first, so the selection setter's
        ' condition passes with Nothing and the selection really is cleared.
        SelectedNutritionAssessmentQuestionDetail = Nothing
        NeedsUpdate = False
        ' Worked example: if one staged question has IsAdded set, the page stays dirty and Save
        ' stays enabled; with none staged it becomes False.
        PageIsDirty = m_AllNutritionAssessmentQuestions.Any(Function(x) x.IsAdded OrElse x.IsUpdated)
        ' Removes errors raised by the per-field validation while the form was edited.
        ClearAllValidationErrors()
    End Sub

    Private Sub OnDeleteSelectedAnswerDetail(ByVal Param As Object)
        ' Confirmation goes through ShowMessageBox, and ConfirmDeleteAnswer receives the pressed
        ' button.
        ShowMessageBox("Are you sure you want to delete the selected answer?", "Delete Selected Answer",
             MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf ConfirmDeleteAnswer, True)
    End Sub

    Private Sub ConfirmDeleteAnswer(ByVal Args As MessageBoxButtonPressedEventArgs)
        If Args.Result = MessageBoxResult.Yes Then
        End If
    End Sub

    Private Sub OnDeleteSelectedQuestionDetail(ByVal Param As Object)
        ' Confirmation goes through ShowMessageBox, and ConfirmDeleteQuestion receives the pressed
        ' button.
        ShowMessageBox("Are you sure you want to delete the selected question?", "Delete Selected Question",
            MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf ConfirmDeleteQuestion, True)
    End Sub

    ''' <summary>
    ''' Resets every search filter and shows the full master list again in a new collection.
    ''' </summary>
    Private Sub OnClear(ByVal Param As Object)
        m_IsFamilyChecked = False
        m_IsDietaryChecked = False
        m_IsProgramChecked = False
        m_SearchSubject = Nothing
        SelectedSearchFoodCategory = Nothing
        ' Builds a new collection over the master list, holding the same question objects.
        m_FilteredNutritionAssessmentQuestions = New ObservableCollection(Of UpcNutritionAssessmentQuestion)(From questions In m_AllNutritionAssessmentQuestions Select questions)
        ' SelectedSearchFoodCategory's setter raises nothing and the filter fields were written
        ' directly, so all changed names are raised here in one call.
        RaisePropertyChanged("IsFamilyChecked", "IsDietaryChecked", "SearchSubject", "FilteredNutritionAssessmentQuestions", "IsProgramChecked", "SelectedSearchFoodCategory")
    End Sub

    Private Sub ConfirmDeleteQuestion(ByVal Args As MessageBoxButtonPressedEventArgs)

    End Sub


    Private Sub ChangeQuestion(ByVal QuestionDetail As NutritionAssessmentQuestions)

        RaisePropertyChanged("AnswerList")
    End Sub

#Region "Change Events - ComponentModel"
    Private Sub OnSelectedNutritionAssessmentQuestionDetailChanged(ByVal QuestionDetail As UpcNutritionAssessmentQuestion)

        ' Returning here keeps unapplied form edits from being overwritten by the row's stored
        ' values.
        If NeedsUpdate Then
            Return
        End If

        ' The form is filled through the property setters, which validate each field and flag
        ' NeedsUpdate as they go.
        AddorUpdateText = "Update"

        SelectedFoodCategory = m_SelectedNutritionAssessmentQuestionDetail.FoodCategory
        SelectedSortOrder = m_SelectedNutritionAssessmentQuestionDetail.SortOrder
        QuestionText = m_SelectedNutritionAssessmentQuestionDetail.QuestionText
        SelectedOperator = m_SelectedNutritionAssessmentQuestionDetail.AcceptableValueOperator
        AcceptableValue = m_SelectedNutritionAssessmentQuestionDetail.AcceptableValue
        ' Marks that the form now holds an existing question, so the next add/update writes back
        ' into it instead of creating a new one.
        IsAssessmentQuestionInAddMode = True
        IsActive = m_SelectedNutritionAssessmentQuestionDetail.IsActive

        RaisePropertyChanged("SelectedFoodCategory",
                             "SelectedOperator",
                             "AcceptableValue",
                             "AddorUpdateText")
        ' The property setters above set NeedsUpdate, and IsActive also sets PageIsDirty, so both
        ' are reset here. Loading a row is not itself a change; only staged questions keep it dirty.
        PageIsDirty = m_AllNutritionAssessmentQuestions.Any(Function(x) x.IsAdded OrElse x.IsUpdated)
        NeedsUpdate = False
        IsNewTopic = False
    End Sub

#End Region

#Region "Validation"
    ''' <summary>
    ''' Sends every staged question, IsAdded or IsUpdated, to
    ''' AddOrUpdateNutrtitionAssesmentQuestion. The filtered set is taken with ToList before the
    ''' loop, so it is fixed before any call runs. Returns True once every staged question has been
    ''' passed on.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        For Each _nq In m_AllNutritionAssessmentQuestions.Where(Function(x) x.IsAdded OrElse x.IsUpdated).ToList()
            _nq.AddOrUpdateNutrtitionAssesmentQuestion()
        Next
        Save = True
    End Function

    ''' <summary>
    ''' Form rules are checked earlier, by ValidateAddQuestion and Validate(PropertyName), when a
    ''' question is staged or a field changes.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        Return True

    End Function

    Public Function ValidateAddAnswer() As Boolean
        ' All errors are cleared first, so the IsValid result reflects only the answer-text check
        ' below.
        ClearAllValidationErrors()
        Dim errorCount As Integer = 0

        ' Nothing and an empty string both add the required-text error.
        If m_AnswerText Is Nothing Then
            AddValidationError("AnswerText", "Question Text is required.", MessageType.Erratum)
            errorCount += 1
        ElseIf m_AnswerText.Length <= 0 Then
            AddValidationError("AnswerText", "Question Text is required.", MessageType.Erratum)
            errorCount += 1
        End If

        RaisePropertyChanged("AnswerText")

        Return IsValid
    End Function

    ''' <summary>
    ''' Clears all errors and then checks each of five rules in turn, recording and notifying every
    ''' failure so they all show at once; returns IsValid. Worked example: a set category, sort
    ''' order 0, no operator, value 0 and empty text give four errors: sort order, operator,
    ''' acceptable value and question text.
    ''' </summary>
    Public Function ValidateAddQuestion() As Boolean
        ClearAllValidationErrors()
        Dim errorCount As Integer = 0

        'Food Category
        If IsNothing(SelectedFoodCategory) Then
            AddValidationError("SelectedFoodCategory", "Select a Food Category.", MessageType.Erratum)
            errorCount += 1
            RaisePropertyChanged("SelectedFoodCategory")
        End If

        'Sort order
        If SelectedSortOrder < 1 Then
            AddValidationError("SelectedSortOrder", "Enter a valid Sort Order.", MessageType.Erratum)
            errorCount += 1
            RaisePropertyChanged("SelectedSortOrder")
        End If

        'Acceptable value operator
        If IsNothing(SelectedOperator) Then
            AddValidationError("SelectedOperator", "Select an Acceptable Value Operator.", MessageType.Erratum)
            errorCount += 1
            RaisePropertyChanged("SelectedOperator")
        End If


        If AcceptableValue < 1 Then
            AddValidationError("AcceptableValue", "Enter an Acceptable Value greater than 0.", MessageType.Erratum)
            errorCount += 1
            RaisePropertyChanged("AcceptableValue")
        End If

        'Question Text
        If QuestionText Is Nothing Then
            AddValidationError("QuestionText", StringTable.BreastPumpIssuance.QuestionTextRequired, MessageType.Erratum)
            errorCount += 1
            RaisePropertyChanged("QuestionText")
        Else
            If QuestionText.Length <= 0 Then
                AddValidationError("QuestionText", StringTable.BreastPumpIssuance.QuestionTextRequired, MessageType.Erratum)
                errorCount += 1
            End If
            ' Raised whether or not an error was added, so a cleared error also disappears from
            ' the view.
            RaisePropertyChanged("QuestionText")
        End If

        Return IsValid
    End Function

    ''' <summary>
    ''' Clears and rechecks only the named field, using the same rules as ValidateAddQuestion, then
    ''' raises a change for that name. That raise is the only notification the SelectedFoodCategory,
    ''' SelectedOperator and AcceptableValue setters produce; a name with no rule only gets the
    ''' notification.
    ''' </summary>
    Public Sub Validate(ByVal PropertyName As String)
        Dim count As Integer = 0


        Select Case PropertyName
            Case "QuestionText"
                ClearValidationErrors("QuestionText")
                'No Question
                If QuestionText Is Nothing Then
                    AddValidationError("QuestionText", StringTable.BreastPumpIssuance.QuestionTextRequired, MessageType.Erratum)
                    count += 1
                ElseIf QuestionText.Length <= 0 Then
                    AddValidationError("QuestionText", StringTable.BreastPumpIssuance.QuestionTextRequired, MessageType.Erratum)
                    count += 1
                End If
            Case "AcceptableValue"
                ClearValidationErrors("AcceptableValue")
                'Acceptable value < 1
                If AcceptableValue < 1 Then
                    AddValidationError("AcceptableValue", "Enter an Acceptable Value greater than 0.", MessageType.Erratum)
                    count += 1
                End If
            Case "SelectedOperator"
                ClearValidationErrors("SelectedOperator")
                'Acceptable value operator
                If IsNothing(SelectedOperator) Then
                    AddValidationError("SelectedOperator", "Select an Acceptable Value Operator.", MessageType.Erratum)
                    count += 1
                End If
            Case "SelectedSortOrder"
                ClearValidationErrors("SelectedSortOrder")
                If SelectedSortOrder < 1 Then
                    AddValidationError("SelectedSortOrder", "Enter a valid Sort Order.", MessageType.Erratum)
                    count += 1
                End If
            Case "SelectedFoodCategory"
                ClearValidationErrors("SelectedFoodCategory")
                If IsNothing(SelectedFoodCategory) Then
                    AddValidationError("SelectedFoodCategory", "Select a Food Category.", MessageType.Erratum)
                    count += 1
                End If
        End Select

        RaisePropertyChanged(PropertyName)
    End Sub

    Public Function HasAnswerChanged() As Boolean
        Dim hasValue As Boolean
        Dim answerChanged As Boolean = False
        If m_AnswerDetailsSaveButtonTitle = "Add Answer" Then
            If Not m_AnswerText Is Nothing AndAlso m_AnswerText.Length > 0 Then
                answerChanged = True
            End If
            If m_SortOrder > 0 Then
                answerChanged = True
            End If
        End If
        Return hasValue
    End Function

    Public Function HasQuestionChanged() As Boolean
        Dim hasValue As Boolean
        hasValue = True
        Return hasValue
    End Function

#End Region

#Region "Public Commands"

    ''' <summary>
    ''' Each command getter here builds a new RelayCommand on every read.
    ''' </summary>
    Public ReadOnly Property CancelAddNutritionAssessmentQuestionCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelPopup)
        End Get
    End Property

    Public ReadOnly Property AddNutritionAssessmentQuestionCommand As ICommand
        Get
            ' The same handler is also bound to AddOrUpdateCommand below.
            Return New RelayCommand(AddressOf OnAddOrUpdateQuestionDetail)
        End Get
    End Property

    Public ReadOnly Property SaveCommand As ICommand
        Get
            ' Save can run only while PageIsDirty is True, that is while staged questions exist or
            ' the active flag was toggled.
            Return New RelayCommand(AddressOf OnSave, Function() PageIsDirty)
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

    Public ReadOnly Property AddOrUpdateCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddOrUpdateQuestionDetail)
        End Get
    End Property

    Public ReadOnly Property ClearQuestionDetailCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearQuestionDetail)
        End Get
    End Property

    Public ReadOnly Property DeleteSelectedAnswerCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteSelectedAnswerDetail)
        End Get
    End Property

    Public ReadOnly Property DeleteSelectedQuestionCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteSelectedQuestionDetail)
        End Get
    End Property

#End Region

End Class
