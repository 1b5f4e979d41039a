' Backs the grant edit page by wrapping one grant model and exposing its fields, plus observable
' lists of allocation, letter-of-credit and award-document items, for binding. CollectionChanged
' handlers mirror edits to these lists into the grant model. The helper view models keep their own
' dirty and validation state, which the page-level PageIsDirty and ValidationErrors properties
' combine. Totals such as the remaining award amount and the authorized letter-of-credit sum are
' recomputed when event-aggregator events arrive; Initialize subscribes to these events and Unload
' must unsubscribe. Saving validates everything, writes the grant through its model, then reloads
' the current award document and clears dirty flags.
Imports System.Windows

''' <summary>
''' This class is the view model for the Grant page.
''' </summary>
Public Class ManageGrant
    Inherits ViewModelBase

#Region "Fields and Constructors"
    'Declare Grant
    Private m_Grant As Model.Grant
    ''' <summary>
    ''' Loaded from the model on the first read of Funds and kept for the life of this view model.
    ''' </summary>
    Private m_Funds As IList(Of Model.Fund)
    ''' <summary>
    ''' Created on the first read of ThreadedCommentsVM, which also attaches the comment event
    ''' handlers.
    ''' </summary>
    Private m_ThreadedCommentsVM As ThreadedComments

    ''' <summary>
    ''' These three hold the item chosen by a delete command until the confirmation box calls back.
    ''' The callback removes whatever is stored here, so a second delete request before the answer
    ''' replaces the target.
    ''' </summary>
    Private m_DeleteGrantAllocation As GrantAllocationHelper
    Private m_DeleteLOC As LetterOfCreditHelper
    Private m_DeleteGrantAwardDocument As Model.GrantAwardDocument
    Private m_SelectedGrantAllocationIndex As Integer

    ''' <summary>
    ''' Starts a new, unsaved grant: both dates are today's date, the type is the first configured
    ''' grant type, the status ID is 2 and the agency is the current user's. GrantTypes(0) fails if
    ''' no grant types are configured.
    ''' </summary>
    Sub New()
        'Initialize Grant
        m_Grant = New Model.Grant()
        m_Grant.GrantStartDate = Tormevo.Model.TormevoDate.Today.Date
        m_Grant.GrantEndDate = Tormevo.Model.TormevoDate.Today.Date
        m_Grant.GrantType = GrantTypes(0)
        m_Grant.GrantStatusID = 2
        m_Grant.StateAgencyID = Tormevo.Model.AppUser.GetStateAgencyID()
        ' Must run after the defaults above are set, because Initialize copies the dates and
        ' builds the helper lists from m_Grant.
        Initialize()
    End Sub

    ''' <summary>
    ''' Wraps an existing grant without changing it; the page stays clean until a setter or a list
    ''' change runs.
    ''' </summary>
    Sub New(Grant As Model.Grant)
        m_Grant = Grant
        Initialize()
    End Sub

    ''' <summary>
    ''' Writes straight to the model and marks the page dirty, with no validation and no change
    ''' notice.
    ''' </summary>
    Public Property LiquidationDate As Date?
        Get
            Return m_Grant.LiquidationDate
        End Get
        Set(ByVal Value As Date?)
            m_Grant.LiquidationDate = Value
            PageIsDirty = True
        End Set
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' The page counts as dirty if its own flag is set or if the current award document, any
    ''' allocation helper or any letter-of-credit helper is dirty. These are checked in that order
    ''' and the check stops at the first hit. Setting the value only touches the base flag, so
    ''' assigning False does not clear the helpers; OnSave clears the allocation and
    ''' letter-of-credit helpers separately.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            Dim IsPageDirty As Boolean = MyBase.PageIsDirty
            If Not IsPageDirty Then
                ' Requires CurrentGrantAwardDocument to be set, which Initialize ensures through
                ' LoadCurrentGrantAwardDocument.
                IsPageDirty = CurrentGrantAwardDocument.PageIsDirty
            End If

            If Not IsPageDirty Then
                For Each GrantAllocationVM In GrantAllocations
                    If GrantAllocationVM.PageIsDirty Then
                        IsPageDirty = True
                        Exit For
                    End If
                Next
            End If

            If Not IsPageDirty Then
                For Each LetterOfCreditVM In LetterOfCredits
                    If LetterOfCreditVM.PageIsDirty Then
                        IsPageDirty = True
                        Exit For
                    End If
                Next
            End If

            Return IsPageDirty
        End Get
        Set(ByVal value As Boolean)
            MyBase.PageIsDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Read from the shared configuration on every access rather than cached here.
    ''' </summary>
    Public ReadOnly Property GrantTypes As IList(Of Model.Lookup.GrantType)
        Get
            Return Model.Configuration.Current.GrantTypes
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets selected GrantType object
    ''' </summary>
    ''' <value>The selected GrantType object</value>

    Public Property SelectedGrantType As Model.Lookup.GrantType
        Get
            ' Resolves the model's GrantTypeID against the configured list. Yields Nothing when no
            ' type matches and throws if two configured types share the ID.
            Return (From _Item In GrantTypes
                Where _Item.ID = m_Grant.GrantTypeID).SingleOrDefault
        End Get
        Set(ByVal value As Model.Lookup.GrantType)
            ' Assigns the type object rather than an ID, and raises no change notice of its own.
            m_Grant.GrantType = value
            PageIsDirty = True
        End Set
    End Property

    Public Property Title As String
        Get
            Return m_Grant.GrantTitle
        End Get
        Set(ByVal value As String)
            m_Grant.GrantTitle = value
            ' A blank or whitespace-only title becomes an error as soon as it is typed, not only
            ' at save time.
            Validate("Title")
            PageIsDirty = True
        End Set
    End Property

    Public Property ReferenceNumber As String
        Get
            Return m_Grant.GrantReferenceNumber
        End Get
        Set(ByVal value As String)
            m_Grant.GrantReferenceNumber = value
            ' Whether a blank value is an error depends on the current award document being an
            ' estimate; see Validate.
            Validate("ReferenceNumber")
            PageIsDirty = True
        End Set
    End Property

    Public Property CFDANumber As String
        Get
            Return m_Grant.CFDANumber
        End Get
        Set(ByVal value As String)
            m_Grant.CFDANumber = value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from the model date so the page can show a cleared date while the model keeps its
    ''' last real date.
    ''' </summary>
    Private m_StartDate As Date?
    
    Public Property StartDate As Date?
        Get
            Return m_StartDate
        End Get
        Set(ByVal value As Date?)
            m_StartDate = value
            ' Only a non-empty date reaches the model. Clearing the field leaves the model's
            ' previous date and fiscal-year range in place, and Validate then reports the missing
            ' date.
            If value.HasValue Then
                m_Grant.GrantStartDate = value.Value
                ' Pushes the recomputed fiscal-year range into every allocation helper so their
                ' choices follow the new dates.
                UpdateAllowedFiscalYears()
            End If
            Validate("StartDate")
            PageIsDirty = True
        End Set
    End Property

    Private m_EndDate As Date?

    Public Property EndDate As Date?
        Get
            Return m_EndDate
        End Get
        Set(ByVal value As Date?)
            m_EndDate = value
            If value.HasValue Then
                m_Grant.GrantEndDate = value.Value
                UpdateAllowedFiscalYears()
            End If
            Validate("EndDate")
            PageIsDirty = True
            RaisePropertyChanged("EndDate")
        End Set
    End Property

    Public Property AccountID As String
        Get
            Return m_Grant.AccountID
        End Get
        Set(ByVal value As String)
            m_Grant.AccountID = value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Taken from the model's current award document, not from the CurrentGrantAwardDocument helper
    ''' being edited; 0 when the model has none.
    ''' </summary>
    Public ReadOnly Property TotalGrantAmount As Decimal
        Get
            Return If(m_Grant.CurrentGrantAwardDocument Is Nothing, 0, m_Grant.CurrentGrantAwardDocument.GrantAwardAmount)
        End Get
    End Property

    ''' <summary>
    ''' Only the list built in Initialize carries OnGrantAllocationCollectionChanged, which mirrors
    ''' edits into the model; the setter attaches no handler to a replacement list.
    ''' </summary>
    Private m_GrantAllocations As ObjectModel.ObservableCollection(Of GrantAllocationHelper)
    Public Property GrantAllocations As ObjectModel.ObservableCollection(Of GrantAllocationHelper)
        Get
            Return m_GrantAllocations
        End Get
        Set(value As ObjectModel.ObservableCollection(Of GrantAllocationHelper))
            m_GrantAllocations = value
        End Set
    End Property

    Private m_LetterOfCredits As ObjectModel.ObservableCollection(Of LetterOfCreditHelper)
    Public Property LetterOfCredits As ObjectModel.ObservableCollection(Of LetterOfCreditHelper)
        Get
            Return m_LetterOfCredits
        End Get
        Set(value As ObjectModel.ObservableCollection(Of LetterOfCreditHelper))
            m_LetterOfCredits = value
        End Set
    End Property

    Private m_GrantAwardDocuments As ObjectModel.ObservableCollection(Of Model.GrantAwardDocument)
    Public Property GrantAwardDocuments As ObjectModel.ObservableCollection(Of Model.GrantAwardDocument)
        Get
            ' Built lazily as a copy of the model's documents, with the mirroring handler attached
            ' to each new list. OnSave sets the field to Nothing to force a rebuild from the model
            ' on the next read.
            If m_GrantAwardDocuments Is Nothing Then
                If m_Grant.GrantAwardDocuments.Count <> 0 Then
                    m_GrantAwardDocuments = New ObjectModel.ObservableCollection(Of Model.GrantAwardDocument)(m_Grant.GrantAwardDocuments)
                Else
                    m_GrantAwardDocuments = New ObjectModel.ObservableCollection(Of Model.GrantAwardDocument)()
                End If
                AddHandler m_GrantAwardDocuments.CollectionChanged, AddressOf OnGrantAwardDocumentCollectionChanged
            End If
            Return m_GrantAwardDocuments
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of Model.GrantAwardDocument))
            ' An assigned list also gets the handler, so adds and removes on it reach the model.
            m_GrantAwardDocuments = value
            AddHandler m_GrantAwardDocuments.CollectionChanged, AddressOf OnGrantAwardDocumentCollectionChanged
            RaisePropertyChanged("GrantAwardDocuments")
        End Set
    End Property

    Private m_CurrentGrantAwardDocument As GrantAwardDocumentHelper

    ''' <summary>
    ''' While the grant is unsaved, each new helper gets amendment number 0, and the remaining
    ''' amount is recomputed against the helper's award amount. IsAddEnabled is announced along with
    ''' it because it depends on whether this helper's document is already in the list.
    ''' </summary>
    Public Property CurrentGrantAwardDocument As GrantAwardDocumentHelper
        Get
            Return m_CurrentGrantAwardDocument
        End Get
        Set(ByVal value As GrantAwardDocumentHelper)
            m_CurrentGrantAwardDocument = value
            InitializeAmendmentNumber(value)
            UpdateGrantAwardAmountRemaining(Nothing)

            RaisePropertyChanged("CurrentGrantAwardDocument", "IsAddEnabled")
        End Set
    End Property

    Public ReadOnly Property IsAddEnabled As Boolean
        Get
            ' True only while the edited document is not yet in GrantAwardDocuments and the page
            ' is editable. Reading it also builds that list if needed.
            Return (Not GrantAwardDocuments.Contains(CurrentGrantAwardDocument.GrantAwardDocument) And Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property Funds As IList(Of Model.Fund)
        Get
            If m_Funds Is Nothing Then
                m_Funds = Model.Fund.GetAllFunds()
            End If
            Return m_Funds
        End Get
    End Property

    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                ' A grant with a thread ID opens that existing thread. An ID of 0 means there is
                ' no thread yet, so an empty one is started, and OnSave copies its ID into the
                ' grant.
                If (m_Grant.CommentThreadID <> 0) Then
                    m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread With {.ID = m_Grant.CommentThreadID})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                ' All three comment events can only raise the page's dirty flag, never clear it.
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' Used in the brassplates they need an integer to compare changes happened. Nothing to do with an actual Index
    ''' </summary>

    Public Property SelectedGrantAllocationIndex() As Integer
        Get
            Return m_SelectedGrantAllocationIndex
        End Get
        Set(ByVal value As Integer)
            ' Raises the notice on every assignment, even when the value is unchanged.
            m_SelectedGrantAllocationIndex = value
            RaisePropertyChanged("SelectedGrantAllocationIndex")
        End Set
    End Property

    ''' <summary>
    ''' Set directly in Initialize without a notice; later updates go through the private setter and
    ''' come from the letter-of-credit event.
    ''' </summary>
    Private m_TotalLOCAuthorizedAmount As Decimal

    Public Property TotalLOCAuthorizedAmount As Decimal
        Get
            Return m_TotalLOCAuthorizedAmount
        End Get
        Private Set(ByVal value As Decimal)
            m_TotalLOCAuthorizedAmount = value
            RaisePropertyChanged("TotalLOCAuthorizedAmount")
        End Set
    End Property

    ''' <summary>
    ''' Stays True once any allocation is added, removed or replaced, because only the collection
    ''' handler writes it. The property also reports True while any allocation helper is dirty.
    ''' </summary>
    Private m_HasGrantAllocationChanges As Boolean
    Public ReadOnly Property HasGrantAllocationChanges As Boolean
        Get
            If m_HasGrantAllocationChanges Then
                Return True
            End If
            For Each GrantAllocattionVM In GrantAllocations
                If GrantAllocattionVM.PageIsDirty Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Same rule as for allocations: the flag is set by list edits, and any dirty letter-of-credit
    ''' helper also counts.
    ''' </summary>
    Private m_HasLetterOfCreditChanges As Boolean
    Public ReadOnly Property HasLetterOfCreditChanges As Boolean
        Get
            If m_HasLetterOfCreditChanges Then
                Return True
            End If
            For Each LetterOfCreditVM In LetterOfCredits
                If LetterOfCreditVM.PageIsDirty Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Set by award-document list changes and by updates to a saved current document. Unlike the
    ''' two flags above, it does not consult any helpers.
    ''' </summary>
    Private m_HasGrantAwardDocumentChanges As Boolean
    Public ReadOnly Property HasGrantAwardDocumentChanges As Boolean
        Get
            Return m_HasGrantAwardDocumentChanges
        End Get
    End Property

    ''' <summary>
    ''' Equals the award amount of the edited document minus all entered allocation amounts, so it
    ''' can go negative when the allocations exceed the award.
    ''' </summary>
    Private m_GrantAwardAmountRemaining As Decimal
    Public Property GrantAwardAmountRemaining As Decimal
        Get
            Return m_GrantAwardAmountRemaining
        End Get
        Private Set(ByVal value As Decimal)
            m_GrantAwardAmountRemaining = value
            RaisePropertyChanged("GrantAwardAmountRemaining")
        End Set
    End Property

    Private m_FiscalYears As IList(Of Model.FiscalYear)

    Public ReadOnly Property FiscalYears As IList(Of Model.FiscalYear)
        Get
            If m_FiscalYears Is Nothing Then
                ' Loaded once on first read and cached.
                m_FiscalYears = Model.FiscalYear.GetFederal()
            End If
            Return m_FiscalYears
        End Get
    End Property

    Private m_SelectedGrantAwardDocument As Model.GrantAwardDocument

    Public Property SelectedGrantAwardDocument As Model.GrantAwardDocument
        Get
            Return m_SelectedGrantAwardDocument
        End Get
        Set(ByVal value As Model.GrantAwardDocument)
            m_SelectedGrantAwardDocument = value
            RaisePropertyChanged("SelectedGrantAwardDocument", "HasSelectedGrantAwardDocument")
        End Set
    End Property

    Public ReadOnly Property HasSelectedGrantAwardDocument As Boolean
        Get
            Return Not SelectedGrantAwardDocument Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' To pass in all funds that can be allocated to.
    ''' </summary>
    Public ReadOnly Property AllowedFiscalYears As List(Of Model.FiscalYear)
        Get
            ' The model's last non-empty dates are used, so a cleared date keeps the previous
            ' range. A date that falls in no fiscal year yields ID 0 from FirstOrDefault.
            Dim StartingFiscalYearID = (From _Item In FiscalYears
                Where _Item.StartDate <= m_Grant.GrantStartDate AndAlso _Item.EndDate >= m_Grant.GrantStartDate
                Select _Item.ID).FirstOrDefault

            Dim EndingFiscalYearID = (From _Item In FiscalYears
                Where _Item.StartDate <= m_Grant.GrantEndDate AndAlso _Item.EndDate >= m_Grant.GrantEndDate
                Select _Item.ID).FirstOrDefault
            ' IDs are compared as a range, so this relies on fiscal-year IDs rising in the same
            ' order as the years. Example: a start date inside year ID 10 and an end date inside
            ' year ID 12 give years 10, 11 and 12, sorted by ID. An end date that falls before the
            ' start date gives an empty list. Each read builds a new list.
            Return (From _Item In FiscalYears.Where(Function(fc) StartingFiscalYearID <= fc.ID AndAlso fc.ID <= EndingFiscalYearID)
               Order By _Item.ID).ToList
        End Get
    End Property

    ''' <summary>
    ''' Chains this page's errors with those of every allocation helper, every letter-of-credit
    ''' helper and the current award document. Concat is deferred, so the helpers' errors are read
    ''' when the sequence is enumerated, not when the property is read.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim AllValidationErrors = MyBase.ValidationErrors
            For Each GrantAllocationVM In GrantAllocations
                AllValidationErrors = AllValidationErrors.Concat(GrantAllocationVM.ValidationErrors)
            Next
            For Each LetterOfCreditVM In LetterOfCredits
                AllValidationErrors = AllValidationErrors.Concat(LetterOfCreditVM.ValidationErrors)
            Next
            AllValidationErrors = AllValidationErrors.Concat(CurrentGrantAwardDocument.ValidationErrors)
            Return AllValidationErrors
        End Get
    End Property

    Public Overrides Sub CheckPreSaveValidation()
        ' Each of these three fields that was never validated is assigned to itself so that its
        ' setter runs Validate; an empty date then gets its missing-date error. The setters also
        ' mark the page dirty. Allocation helpers are asked to do the same, while letter-of-credit
        ' helpers and the award document are not called here.
        If Not HasBeenValidated("StartDate") Then
            StartDate = m_StartDate
        End If
        If Not HasBeenValidated("EndDate") Then
            EndDate = m_EndDate
        End If
        If Not HasBeenValidated("Title") Then
            Title = m_Grant.GrantTitle
        End If
        For Each GrantAllocationVM In GrantAllocations
            GrantAllocationVM.CheckPreSaveValidation()
        Next
    End Sub

#End Region

#Region "Validation"
    ''' <summary>
    ''' Function to check whether current document is Estimate or Award.
    ''' </summary>
    Private Function IsEstimate() As Boolean
        ' Requires CurrentGrantAwardDocument to be set.
        Return CurrentGrantAwardDocument.IsEstimate
    End Function

    ''' <summary>
    ''' Validate using current loaded property state, will show error if not valid
    ''' </summary>
    ''' <param name="PropertyName">The property to validate</param>
    Private Sub Validate(ByVal PropertyName As String)
        ' Errors for this name are cleared first, so each call reports only the current state. A
        ' name not handled below is just cleared and announced.
        ClearValidationErrors(PropertyName)

        If String.Equals(PropertyName, "StartDate") Then
            If StartDate.HasValue Then
                ' With this date present, the range check runs under its own error key, so either
                ' date setter can clear and re-evaluate it.
                ValidateStartDateWithEndDate()
            Else
                AddValidationError(PropertyName, StringTable.Finance.Grant.ValidationErrorMessages.InValidGrantStartDate, MessageType.Erratum)
            End If
        ElseIf String.Equals(PropertyName, "EndDate") Then
            If EndDate.HasValue Then
                ValidateStartDateWithEndDate()
            Else
                AddValidationError(PropertyName, StringTable.Finance.Grant.ValidationErrorMessages.InValidGrantEndDate, MessageType.Erratum)
            End If
        ElseIf String.Equals(PropertyName, "Title") Then
            If Title Is Nothing OrElse Title.Trim().Equals(String.Empty) Then
                AddValidationError(PropertyName, StringTable.Finance.Grant.ValidationErrorMessages.GrantTitleRequired, MessageType.Erratum)
            End If
        ElseIf String.Equals(PropertyName, "ReferenceNumber") Then
            ' Required only while the current award document is not an estimate.
            If Not IsEstimate() AndAlso (ReferenceNumber Is Nothing OrElse ReferenceNumber.Trim().Equals(String.Empty)) Then
                AddValidationError(PropertyName, StringTable.Finance.Grant.ValidationErrorMessages.GrantReferenceNumberRequired, MessageType.Erratum)
            End If
        End If

        ' This is the only PropertyChanged raised by the StartDate, Title and ReferenceNumber
        ' setters; EndDate raises its own as well.
        RaisePropertyChanged(PropertyName)
    End Sub

    Private Sub ValidateStartDateWithEndDate()
        ClearValidationErrors("StartDateEndDate")

        Dim endDateCannotBeEarlierMessage = StringTable.Finance.Grant.ValidationErrorMessages.InValidGrantDates

        ' Comparing two nullable dates when either one is empty yields Nothing, which If treats as
        ' false, so no range error is added then. Example: a start date one day after the end date
        ' adds the error; equal dates pass.
        If (StartDate > EndDate) Then
            AddValidationError("StartDateEndDate", endDateCannotBeEarlierMessage, MessageType.Erratum)
        End If
    End Sub

    Private Sub UpdateAllowedFiscalYears()
        ' Each read of AllowedFiscalYears builds a fresh list, so each helper gets its own copy of
        ' the range.
        For Each GrantAllocationVM In GrantAllocations
            GrantAllocationVM.AllowedFiscalYears = AllowedFiscalYears
        Next
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Initialize the Viewmodel
    ''' </summary>
    Private Sub Initialize()
        ListenforErrorChanges = True
        HelpLink = Help.Create_New_Grant
        ' The date fields are set from the model before the allocation helpers are built.
        m_StartDate = m_Grant.GrantStartDate
        m_EndDate = m_Grant.GrantEndDate

        ' The helpers are first built into a plain list and the observable collection is created
        ' from it, so no CollectionChanged fires. That way the existing allocations are not added
        ' to the model a second time or counted as changes.
        If m_Grant.GrantAllocations.Count <> 0 Then
            Dim GrantAllocationsVMLists As List(Of GrantAllocationHelper) = New List(Of GrantAllocationHelper)
            For Each ga In m_Grant.GrantAllocations
                Dim GrantAllocationHelper = New GrantAllocationHelper(ga)
                ' Each loaded allocation gets the fiscal-year range computed from the model's
                ' dates.
                GrantAllocationHelper.AllowedFiscalYears = AllowedFiscalYears
                GrantAllocationsVMLists.Add(GrantAllocationHelper)
            Next
            m_GrantAllocations = New ObjectModel.ObservableCollection(Of GrantAllocationHelper)(GrantAllocationsVMLists)
        Else
            m_GrantAllocations = New ObjectModel.ObservableCollection(Of GrantAllocationHelper)()
        End If

        ' The handler is attached only after the initial items are in place.
        AddHandler m_GrantAllocations.CollectionChanged, AddressOf OnGrantAllocationCollectionChanged

        If m_Grant.LetterOfCredits.Count <> 0 Then
            Dim LetterOfCreditVMLists As List(Of LetterOfCreditHelper) = New List(Of LetterOfCreditHelper)
            For Each loc As Model.LetterOfCredit In m_Grant.LetterOfCredits
                LetterOfCreditVMLists.Add(New LetterOfCreditHelper(loc))
            Next
            m_LetterOfCredits = New ObjectModel.ObservableCollection(Of LetterOfCreditHelper)(LetterOfCreditVMLists)
        Else
            m_LetterOfCredits = New ObjectModel.ObservableCollection(Of LetterOfCreditHelper)()
        End If

        AddHandler m_LetterOfCredits.CollectionChanged, AddressOf OnLetterOfCreditCollectionChanged

        ' Initial sum of the authorized amounts, assigned to the field so that no change notice is
        ' raised during construction.
        m_TotalLOCAuthorizedAmount = (From _Item In LetterOfCredits
                        Select _Item.AuthorizedAmount).Sum()

        ' Must come after both helper lists exist, because setting CurrentGrantAwardDocument
        ' recomputes the remaining amount, which reads GrantAllocations.
        LoadCurrentGrantAwardDocument()

        ' All three handlers run on the UI thread. The allocation-amount event calls
        ' UpdateGrantAwardAmountRemaining directly, and its Object parameter takes the event's
        ' payload. Unload must remove the same three subscriptions.
        EventAggregatorservice.EventService.GetEvent(Of LetterOfCreditAuthorizedAmountUpdateEvent)().Subscribe(AddressOf OnLetterOfCreditAuthorizedAmountUpdate, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
        EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent)().Subscribe(AddressOf OnGrantAwardDocumentUpdate, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
        EventAggregatorservice.EventService.GetEvent(Of GrantAllocationAmountUpdateEvent)().Subscribe(AddressOf UpdateGrantAwardAmountRemaining, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
    End Sub

    ''' <summary>
    ''' Removes the three subscriptions made in Initialize, using the same method references.
    ''' </summary>
    Public Overrides Sub Unload()
        MyBase.Unload()

        EventAggregatorservice.EventService.GetEvent(Of LetterOfCreditAuthorizedAmountUpdateEvent)().Unsubscribe(AddressOf OnLetterOfCreditAuthorizedAmountUpdate)
        EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent)().Unsubscribe(AddressOf OnGrantAwardDocumentUpdate)
        EventAggregatorservice.EventService.GetEvent(Of GrantAllocationAmountUpdateEvent)().Unsubscribe(AddressOf UpdateGrantAwardAmountRemaining)
    End Sub

    ''' <summary>
    ''' Update the total authorized amount when receive the letterOfCreditAuthorizedAmountUpdateEvent
    ''' </summary>
    Private Sub OnLetterOfCreditAuthorizedAmountUpdate(paramater As Object)
        ' Recomputed from every helper's current authorized amount rather than adjusted by the
        ' change, so any publisher can send Nothing.
        TotalLOCAuthorizedAmount = (From _Item In LetterOfCredits
                    Select _Item.AuthorizedAmount).Sum()
    End Sub

    Private Sub OnGrantAwardDocumentUpdate(paramater As Object)
        ' Only an already-saved document (ID not 0) marks award-document changes. Edits to a new
        ' document are picked up when it is added to the list.
        If CurrentGrantAwardDocument.ID <> 0 Then
            m_HasGrantAwardDocumentChanges = True
        End If

        'Reference Number is conditional required. 
        If Not IsEstimate() Then
            ' Switching the document to an estimate removes a pending missing-reference error;
            ' switching it back re-checks the reference number.
            Validate("ReferenceNumber")
        Else
            ClearValidationErrors("ReferenceNumber")
        End If

        ' A non-Nothing payload triggers a refresh of the remaining balance against the current
        ' document.
        If paramater IsNot Nothing Then
            UpdateGrantAwardAmountRemaining(Nothing)
        End If

    End Sub

    Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
        If m_ThreadedCommentsVM IsNot Nothing Then
            ' Only raises the page flag; a clean comment view model leaves the page flag as it
            ' was.
            If m_ThreadedCommentsVM.PageIsDirty Then
                PageIsDirty = True
            End If
        End If
    End Sub

    Private Sub OnGrantAllocationCollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ' Mirrors each list edit into the grant model, and new helpers receive the current
        ' fiscal-year range. For Replace, the new items are added before the old ones are removed.
        ' Move and Reset change nothing in the model but still fall through and set the flags
        ' below.
        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                For Each newitem In e.NewItems
                    Dim NewGrantAllocationHelper = DirectCast(newitem, GrantAllocationHelper)
                    NewGrantAllocationHelper.AllowedFiscalYears = AllowedFiscalYears
                    m_Grant.AddGrantAllocation(NewGrantAllocationHelper.GrantAllocation)
                Next
            Case Collections.Specialized.NotifyCollectionChangedAction.Remove
                For Each removeItem In e.OldItems
                    m_Grant.RemoveGrantAllocation(DirectCast(removeItem, GrantAllocationHelper).GrantAllocation)
                Next
            Case Collections.Specialized.NotifyCollectionChangedAction.Replace
                For Each newitem In e.NewItems
                    m_Grant.AddGrantAllocation(DirectCast(newitem, GrantAllocationHelper).GrantAllocation)
                Next

                For Each removeItem In e.OldItems
                    m_Grant.RemoveGrantAllocation(DirectCast(removeItem, GrantAllocationHelper).GrantAllocation)
                Next
        End Select

        ' Set for every action, so any list edit counts as a change even if it is undone later.
        m_HasGrantAllocationChanges = True
        PageIsDirty = True

    End Sub

    Private Sub OnLetterOfCreditCollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                For Each newitem In e.NewItems
                    Dim NewLetterOfCreditHelper = DirectCast(newitem, LetterOfCreditHelper)
                    ' A letter of credit added to an unsaved grant starts at amendment number 0.
                    InitializeAmendmentNumber(NewLetterOfCreditHelper)
                    m_Grant.AddLetterOfCredit(NewLetterOfCreditHelper.LetterOfCredit)
                Next
            Case Collections.Specialized.NotifyCollectionChangedAction.Remove
                For Each removeItem In e.OldItems
                    m_Grant.RemoveLetterOfCredit(DirectCast(removeItem, LetterOfCreditHelper).LetterOfCredit)
                Next
            Case Collections.Specialized.NotifyCollectionChangedAction.Replace
                For Each newitem In e.NewItems
                    m_Grant.AddLetterOfCredit(DirectCast(newitem, LetterOfCreditHelper).LetterOfCredit)
                Next

                For Each removeItem In e.OldItems
                    m_Grant.RemoveLetterOfCredit(DirectCast(removeItem, LetterOfCreditHelper).LetterOfCredit)
                Next
        End Select

        m_HasLetterOfCreditChanges = True
        PageIsDirty = True
    End Sub

    ''' <summary>
    ''' Uses the same mirroring as for allocations, but this list holds model documents directly, so
    ''' there is no helper to unwrap.
    ''' </summary>
    Private Sub OnGrantAwardDocumentCollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                For Each newitem In e.NewItems
                    m_Grant.AddGrantAwardDocument(CType(newitem, Model.GrantAwardDocument))
                Next
            Case Collections.Specialized.NotifyCollectionChangedAction.Remove
                For Each removeItem In e.OldItems
                    m_Grant.RemoveGrantAwardDocument(CType(removeItem, Model.GrantAwardDocument))
                Next
            Case Collections.Specialized.NotifyCollectionChangedAction.Replace
                For Each newitem In e.NewItems
                    m_Grant.AddGrantAwardDocument(CType(newitem, Model.GrantAwardDocument))
                Next

                For Each removeItem In e.OldItems
                    m_Grant.RemoveGrantAwardDocument(CType(removeItem, Model.GrantAwardDocument))
                Next
        End Select

        m_HasGrantAwardDocumentChanges = True
        PageIsDirty = True
    End Sub


#End Region

#Region "Command Actions"

    Private Sub OnDeleteGrantAllocation(param As Object)
        ' Parameters of any other type are ignored. A saved allocation (ID not 0) whose
        ' CreatedDate lies at least one whole day after today's date returns without a prompt.
        ' Everything else asks for confirmation, which OnGrantAllocationDeleteConfirmation
        ' handles.
        If TypeOf param Is GrantAllocationHelper Then
            m_DeleteGrantAllocation = CType(param, GrantAllocationHelper)
            If m_DeleteGrantAllocation.GrantAllocation.ID <> 0 AndAlso DateDiff(DateInterval.Day, Model.TormevoDate.Today.Date, m_DeleteGrantAllocation.GrantAllocation.CreatedDate) > 0 Then
                Return
            End If

            ShowMessageBox(StringTable.Finance.Grant.GrantAllocation.PromptMessages.DeleteConfirmation, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnGrantAllocationDeleteConfirmation, False)
        End If
    End Sub

    ''' <summary>
    ''' Same rule as OnDeleteGrantAllocation, applied to letters of credit.
    ''' </summary>
    Private Sub OnDeleteLOC(param As Object)
        If TypeOf param Is LetterOfCreditHelper Then
            m_DeleteLOC = CType(param, LetterOfCreditHelper)
            If m_DeleteLOC.LetterOfCredit.ID <> 0 AndAlso DateDiff(DateInterval.Day, Model.TormevoDate.Today.Date, m_DeleteLOC.LetterOfCredit.CreatedDate) > 0 Then
                Return
            End If

            ShowMessageBox(StringTable.Finance.Grant.LetterOfCredit.PromptMessages.DeleteConfirmation, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnLOCDeleteConfirmation, False)
        End If
    End Sub

    ''' <summary>
    ''' Same rule as OnDeleteGrantAllocation, applied to award documents.
    ''' </summary>
    Private Sub OnDeleteGrantAwardDocument(param As Object)
        If TypeOf param Is Model.GrantAwardDocument Then
            m_DeleteGrantAwardDocument = CType(param, Model.GrantAwardDocument)
            If m_DeleteGrantAwardDocument.ID <> 0 AndAlso DateDiff(DateInterval.Day, Model.TormevoDate.Today.Date, m_DeleteGrantAwardDocument.CreatedDate) > 0 Then
                Return
            End If

            ShowMessageBox(StringTable.Finance.Grant.GrantAwardDocument.PromptMessages.DeleteConfirmation, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnGrantAwardDocumentDeleteConfirmation, False)
        End If
    End Sub

    Private Sub OnGrantAllocationDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' Removing the item from the list fires OnGrantAllocationCollectionChanged, which
            ' drops the allocation from the model; the event then refreshes the remaining amount.
            m_GrantAllocations.Remove(m_DeleteGrantAllocation)
            EventAggregatorservice.EventService.GetEvent(Of GrantAllocationAmountUpdateEvent)().Publish(Nothing)
        End If
    End Sub

    Private Sub OnLOCDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            m_LetterOfCredits.Remove(m_DeleteLOC)
            ' Removal reaches the model through the collection handler, and the event makes
            ' OnLetterOfCreditAuthorizedAmountUpdate re-sum the authorized total.
            EventAggregatorservice.EventService.GetEvent(Of LetterOfCreditAuthorizedAmountUpdateEvent)().Publish(Nothing)
        End If
    End Sub

    Private Sub OnGrantAwardDocumentDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' Removal reaches the model through the collection handler; no total is refreshed
            ' here.
            m_GrantAwardDocuments.Remove(m_DeleteGrantAwardDocument)
        End If
    End Sub


    Private Sub OnSave(Param As Object)
        ' Any exception during validation or saving is caught and reported as a warning status
        ' message. Flags that were not yet cleared stay as they were.
        Try
            'CheckPreSaveValidation to display all erratum errors on the page
            CheckPreSaveValidation()

            'Check if CurrentGrantAwardDocument has erratum validation error or checking rule validation error.
            If CurrentGrantAwardDocument.PageIsDirty Then
                CurrentGrantAwardDocument.CheckPreSaveValidation()
            End If

            ' On failure, the error summary is shown and nothing is written.
            If Not IsValid() Then
                IsValidationErrorSummaryVisible = True
                Return
            End If

            IsValidationErrorSummaryVisible = False

            'State funds allocated to Farmers Market Admin must be matched by the state.
            ValidateStateFMAdminFundAllocation()

            ' The thread is saved before the grant so that a newly created thread ID can be stored
            ' on the grant before the grant itself is written. An existing thread ID is kept.
            If m_ThreadedCommentsVM.SaveCommentThread(False) AndAlso m_Grant.CommentThreadID = 0 Then
                m_Grant.CommentThreadID = m_ThreadedCommentsVM.CommentThreadID
            End If

            If CurrentGrantAwardDocument.PageIsDirty Then
                ' A new document is added to the list, and the list's handler adds it to the
                ' model. A saved document is already in the model, so the cached list is dropped
                ' and rebuilt from the model on the next read.
                If CurrentGrantAwardDocument.GrantAwardDocument.ID = 0 Then
                    GrantAwardDocuments.Add(CurrentGrantAwardDocument.GrantAwardDocument)
                Else
                    m_GrantAwardDocuments = Nothing
                    RaisePropertyChanged("GrantAwardDocuments")
                End If
            End If

            ' After the write, the current document is reloaded as the one with the latest
            ' effective date. This replaces the edited helper and its dirty state before the flags
            ' are cleared.
            m_Grant.AddorUpdate()
            LoadCurrentGrantAwardDocument()
            PageIsDirty = False

            ' PageIsDirty = False only clears the base flag, so allocation and letter-of-credit
            ' helpers are cleared one by one. The three change-tracking flags are not reset here.
            For Each grantAllocationVM In GrantAllocations
                grantAllocationVM.PageIsDirty = False
            Next

            For Each loc As LetterOfCreditHelper In LetterOfCredits
                loc.PageIsDirty = False
            Next

            PostStatusMessage(StringTable.Finance.Grant.InformationMessages.GrantSaveSuccess, Events.StatusMessageTypeEnum.Informational)

        Catch ex As Exception
            PostStatusMessage(StringTable.Finance.Grant.InformationMessages.GrantSaveFail, Events.StatusMessageTypeEnum.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' State funds allocated to Farmers Market Admin must be matched by the state.
    ''' </summary>
    Private Sub ValidateStateFMAdminFundAllocation()
        ' Applies only when the selected grant type's ID is not 2 and the grant has allocations.
        ' It only shows an informational message and does not stop OnSave.
        If SelectedGrantType.ID <> 2 AndAlso Not m_Grant Is Nothing AndAlso Not m_Grant.GrantAllocations Is Nothing AndAlso
        m_Grant.GrantAllocations.Count > 0 Then

            ' The allocations checked are those whose FundID appears in the fund list returned for
            ' category 8. The matching test itself is done by the model for the current user's
            ' agency.
            Dim fundIds = Model.Fund.GetAllFundIDsByExpenseRevenueCategory(8)
            Dim EffectiveFiscalYearList = (From _Item In FiscalYears
                Select _Item.ID)

            Dim StateFMAdminFundAllocations = m_Grant.GrantAllocations.Where(Function(o) fundIds.Contains(o.FundID))

            If StateFMAdminFundAllocations.Any Then
                Dim doMatchingStateFMAdminFundsExist As Boolean = Model.GrantAllocation.DoMatchingStateFMAdminFundsExist(StateFMAdminFundAllocations.ToList(), Model.AppUser.GetStateAgencyID())
                If Not doMatchingStateFMAdminFundsExist Then
                    ' {0:P} formats the configured fraction as a percentage, so 0.25 shows as
                    ' 25.00 with a percent sign, and the same value fills both sentences.
                    ShowMessageBox(String.Format("Federal funds allocated to Farmers Market Admin must be matched {0:P} by the state.{1}" +
                                                 "The state configuration is {0:P}.",
                                                Model.SystemConfiguration.Current.MinStateMatchingFMAdminPercent, vbNewLine), "No state funds matching federal Farmers Market - Admin", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                End If
            End If
        End If
    End Sub

    Private Sub OnCancel(Param As Object)
        ' Only publishes a back-navigation request; unsaved edits are not checked here.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub OnAddGrantAwardDocument(param As Object)
        ' Only the edited document is validated here, not the whole page.
        CurrentGrantAwardDocument.CheckPreSaveValidation()
        If Not CurrentGrantAwardDocument.IsValid Then
            IsValidationErrorSummaryVisible = True
            Return
        End If

        IsValidationErrorSummaryVisible = False
        ' Adding the document goes through the handler into the model. The list is then rebuilt
        ' from the model's collection, and the setter reattaches the handler and notifies
        ' bindings.
        GrantAwardDocuments.Add(CurrentGrantAwardDocument.GrantAwardDocument)
        GrantAwardDocuments = New ObjectModel.ObservableCollection(Of Model.GrantAwardDocument)(m_Grant.GrantAwardDocuments)
        ' A fresh helper clears the form, and the published event then recomputes the remaining
        ' amount in every subscriber, including this one.
        CurrentGrantAwardDocument = New GrantAwardDocumentHelper()
        'After adding GrantAwardDocument, the remaining amount should be updated
        EventAggregatorservice.EventService.GetEvent(Of GrantAllocationAmountUpdateEvent)().Publish(Nothing)
    End Sub

    Private Sub OnClearGrantAwardDocument(Param As Object)
        ' Discards the edits by replacing the helper; the setter recomputes the remaining amount
        ' against the empty document.
        CurrentGrantAwardDocument = New GrantAwardDocumentHelper()
    End Sub
#End Region

#Region "Private Methods"

    Private Sub LoadCurrentGrantAwardDocument()
        ' Picks the document with the latest EffectiveDate. Because LINQ ordering is stable, the
        ' first one in model order wins among equal dates. With no documents, an empty helper is
        ' used.
        If m_Grant.GrantAwardDocuments.Count <> 0 Then
            ' Get the current GrantAwardDocument
            Dim GrantAwardDocumentList = (From _Item In m_Grant.GrantAwardDocuments
            Order By _Item.EffectiveDate Descending)
            CurrentGrantAwardDocument = New GrantAwardDocumentHelper(GrantAwardDocumentList(0))
        Else
            CurrentGrantAwardDocument = New GrantAwardDocumentHelper()
        End If
    End Sub

    ''' <summary>
    ''' Example: an award of 100000 with allocations of 60000, empty and 15000 gives 25000, because
    ''' empty amounts are skipped. The Object parameter lets this method serve directly as an event
    ''' handler.
    ''' </summary>
    Private Sub UpdateGrantAwardAmountRemaining(paramater As Object)
        Dim totalAwardAmount As Decimal = CurrentGrantAwardDocument.GrantAwardAmount
        Dim totalAllocationAmout As Decimal = (From _Item In GrantAllocations.Where(Function(_Item) _Item.AllocationAmount.HasValue)
                Select _Item.AllocationAmount.Value).Sum()
        'Refreash amount remaining
        GrantAwardAmountRemaining = totalAwardAmount - totalAllocationAmout
    End Sub

    ''' <summary>
    ''' For an unsaved grant (ID 0), every document helper starts at amendment number 0; for a saved
    ''' grant, the helper keeps its own number.
    ''' </summary>
    Private Sub InitializeAmendmentNumber(Helper As GrantAwardDocumentHelper)
        If m_Grant.ID = 0 Then
            Helper.SetAmendmentNumber(0)
        End If
    End Sub

    ''' <summary>
    ''' Same rule for letter-of-credit helpers.
    ''' </summary>
    Private Sub InitializeAmendmentNumber(Helper As LetterOfCreditHelper)
        If m_Grant.ID = 0 Then
            Helper.AmendmentNumber = 0
        End If
    End Sub
#End Region

#Region "Commands"
    ''' <summary>
    ''' Every read of a command property builds a new RelayCommand, and each one only forwards its
    ''' parameter to the matching handler.
    ''' </summary>
    Public ReadOnly Property DeleteGrantAwardDocumentCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnDeleteGrantAwardDocument))
        End Get
    End Property

    Public ReadOnly Property DeleteGrantAllocationCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnDeleteGrantAllocation))
        End Get
    End Property

    Public ReadOnly Property DeleteLOCCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnDeleteLOC))
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnSave))
        End Get
    End Property

    Public ReadOnly Property AddGrantAwardDocumentCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnAddGrantAwardDocument))
        End Get
    End Property

    Public ReadOnly Property ClearGrantAwardDocumentCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnClearGrantAwardDocument))
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancel))
        End Get
    End Property
   
#End Region

End Class
