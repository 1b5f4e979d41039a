' Drives the caseload allocation screen. A fund selector picks an agency and fiscal year, and
' UpdateAllocations loads one row per local agency or clinic into AllocationItems. The user fills
' in assigned caseloads, thresholds and publish flags, then saves them as live data or under a
' trial name. Rows are AllocationItem view models that wrap model records; their setters mark the
' row modified and publish aggregator events, which this view model handles on the UI thread to
' recompute totals, refresh PublishAll and set PageIsDirty. Which records load and save depends on
' the selected agency type and the AssignDirectToClinic flag, and a non-null trial name switches
' every load and save to the trial model classes.
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Events

''' <summary>
''' Items publish through the same EventAggregatorservice.EventService that this class subscribes
''' to, which is how row edits reach the totals and the dirty flag.
''' </summary>
Public Class CaseloadAllocation
  Inherits ViewModelBase

  ' RULES: 
  ' State + Placeholder/Local Agency then Manual entry on Clinic page
  ' State + Placeholder with direct to clinic configuration then Manual entry on StateAgency page (still Caseload.State.Allocations Table)
  ' State + Specific Clnics entered by State on Clinic page
  ' Local + Placeholder then Manual entry on Clinic page
  ' Local + Specific Clnics entered by State on Clinic page

  Private ReadOnly Property AssignDirectToClinic As Boolean
    Get
      ' Read from the system configuration on every access. When True, state-level allocation goes
      ' straight to clinics instead of local agencies, and local-level totals are measured against
      ' the parent state's total.
      Return SystemConfiguration.Current.CaseloadAllocateDirectToClinic
    End Get
  End Property

  Private ReadOnly Property IsCustomCalculationSelected As Boolean
    Get
      ' True for IDs listed in CaseloadAlgorithm.CustomAlgorithmIDs, which lets
      ' IsCalculationButtonEnabled turn on even when the ID fails the > 0 test of
      ' IsCalculationSelected.
      Return CaseloadAlgorithm.CustomAlgorithmIDs.Contains(SelectedCalculationID)
    End Get
  End Property

  ''' <summary>
  ''' Caseload already given to clinics outside the selected local agency. It is added to
  ''' CaseloadAllocated only in the Local plus direct-to-clinic case, and it is zeroed whenever a
  ''' state agency loads.
  ''' </summary>
  Private Property ClinicAssignedCaseload As Integer
  ''' <summary>
  ''' Remembers which save button started the save, because a trial save finishes later in the name
  ''' popup callback and SaveValidatedAllocation reads this field rather than a parameter.
  ''' </summary>
  Private Property IsTrial As Boolean

  ''' <summary>
  ''' Previous enables the Run Calculation button and Current enables achievement reallocation; see
  ''' the two Is...Enabled properties.
  ''' </summary>
  Public Enum AllocationYear
    Previous
    Current
  End Enum

  Public Sub New()
    HelpLink = Help.Caseload_Allocation

    ' Only the selector's agency and fiscal year are read by this class, so fund selection itself
    ' is hidden.
    m_FundSelectorVM = New FundSelector(50049) With {
      .FundSelectionVisible = False
    }

    AddHandler m_FundSelectorVM.FundSelectorChanged, AddressOf OnFundSelectorChanged
    ' UIThread delivery keeps handlers that touch bindable properties on the dispatcher thread;
    ' Unload removes these four subscriptions using the same delegates.
    EventAggregatorservice.EventService.GetEvent(Of PublishStatusChangedEvent)().Subscribe(AddressOf OnPublishStatusChanged, ThreadOption.UIThread)
    EventAggregatorservice.EventService.GetEvent(Of AssignedCaseloadChangedEvent)().Subscribe(AddressOf OnAssignedCaseloadChanged, ThreadOption.UIThread)
    EventAggregatorservice.EventService.GetEvent(Of AllocationChangedEvent)().Subscribe(AddressOf OnAllocationChanged, ThreadOption.UIThread)
    EventAggregatorservice.EventService.GetEvent(Of SelectTrialAllocationButtonClicked)().Subscribe(AddressOf OpenTrialAllocation, ThreadOption.UIThread)
    ' The initial load runs after the handlers are attached, so the first grid matches the
    ' selector's starting agency and year.
    UpdateAllocations()
  End Sub

  ''' <summary>
  ''' Unsubscribes the same handlers the constructor added, so a closed page stops reacting to row
  ''' events.
  ''' </summary>
  Public Overrides Sub Unload()
    EventAggregatorservice.EventService.GetEvent(Of PublishStatusChangedEvent)().Unsubscribe(AddressOf OnPublishStatusChanged)
    EventAggregatorservice.EventService.GetEvent(Of AssignedCaseloadChangedEvent)().Unsubscribe(AddressOf OnAssignedCaseloadChanged)
    EventAggregatorservice.EventService.GetEvent(Of AllocationChangedEvent)().Unsubscribe(AddressOf OnAllocationChanged)
    EventAggregatorservice.EventService.GetEvent(Of SelectTrialAllocationButtonClicked)().Unsubscribe(AddressOf OpenTrialAllocation)
    MyBase.Unload()
  End Sub

#Region "Commands"

  ''' <summary>
  ''' A fresh RelayCommand is built on each read. CanExecute requires an editable page with unsaved
  ''' changes.
  ''' </summary>
  Public ReadOnly Property SaveCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) Save(False),
                              Function(a) Not PageIsReadOnly And PageIsDirty)
    End Get
  End Property

  ''' <summary>
  ''' Same guard as SaveCommand, but the trial path asks for a name before anything is written.
  ''' </summary>
  Public ReadOnly Property SaveTrialCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) Save(True),
                              Function(a) Not PageIsReadOnly And PageIsDirty)
    End Get
  End Property

  ''' <summary>
  ''' Only opens the picker popup; the chosen trial arrives later through
  ''' SelectTrialAllocationButtonClicked and OpenTrialAllocation.
  ''' </summary>
  Public ReadOnly Property RetrieveTrialCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) RetrieveTrialAllocation())
    End Get
  End Property

  Public ReadOnly Property CancelCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) Cancel())
    End Get
  End Property

  ''' <summary>
  ''' Both calculation-editing commands are gated by the same SecurityManager.HasAccess check rather
  ''' than by page state.
  ''' </summary>
  Public ReadOnly Property NewCalculationCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) NewCalculation(), Function(a) SecurityManager.HasAccess(50015, True))
    End Get
  End Property

  Public ReadOnly Property EditCalculationCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) EditCalculation(), Function(a) SecurityManager.HasAccess(50015, True))
    End Get
  End Property

  ''' <summary>
  ''' Running, reallocating, copying and threshold commands are blocked only by PageIsReadOnly; the
  ''' finer enabling rules live in the Is...Enabled properties.
  ''' </summary>
  Public ReadOnly Property RunCalculationCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) RunCalculation(), Function(a) Not PageIsReadOnly)
    End Get
  End Property
  Public ReadOnly Property AchievementReallocationCommand As ICommand
    Get

      Return New RelayCommand(Sub(o) AchievementReallocation(), Function(a) Not PageIsReadOnly)
    End Get
  End Property

  Public ReadOnly Property AllocateAllCalculatedValuesCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) AllocateAllCalculatedValues(), Function(a) Not PageIsReadOnly)
    End Get
  End Property

  Public ReadOnly Property UnderThresholdApplyCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) UnderThresholdApply(), Function(a) Not PageIsReadOnly)
    End Get
  End Property

  Public ReadOnly Property OverThresholdApplyCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) OverThresholdApply(), Function(a) Not PageIsReadOnly)
    End Get
  End Property

#End Region

#Region "CommandActions"
#Region "Save"
  ''' <summary>
  ''' Entry point for both save buttons. A live save clears the trial name so the reload after
  ''' saving shows live data. Errors from an earlier attempt are cleared first, so the summary shows
  ''' only the current ones.
  ''' </summary>
  Private Sub Save(IsTrialAllocation As Boolean)
    IsTrial = IsTrialAllocation
    If Not IsTrialAllocation Then
      m_TrialAllocationname = Nothing
    End If
    ClearAllValidationErrors()
    Validate()
    If Not IsValid Then
      ShowValidationErrorSummaryPopup = True
    Else
      ShowValidationErrorSummaryPopup = False
      ' Trial saves stop here. The name popup's SaveClicked calls SaveNewTrialAllocation, which
      ' continues with SaveValidatedAllocation once the name passes the duplicate check.
      If IsTrialAllocation Then
        NameEntryPopup = New NameEntry
        AddHandler NameEntryPopup.SaveClicked, AddressOf SaveNewTrialAllocation
        NameEntryPopup.ShowPopup = True
      Else
        SaveValidatedAllocation()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Routes the write by level. A state agency without direct-to-clinic saves local agency rows
  ''' plus the state total; a state agency with direct-to-clinic saves clinic rows plus the state
  ''' total; a local agency saves only its clinic rows. Afterwards the page is marked clean and
  ''' reloaded, so the grid reflects what was stored.
  ''' </summary>
  Private Sub SaveValidatedAllocation(Optional ByVal isNewTrialAllocation As Boolean = False)
    ' True only for a brand-new trial name, in which case the trial save methods write Version 1
    ' instead of the live record's version.
    m_IsNewTrialAllocation = isNewTrialAllocation
    If SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State And Not AssignDirectToClinic Then
      SaveLocalAgencyRecords(IsTrial)
      SaveStateAgencyCaseload(IsTrial)
    ElseIf SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State And AssignDirectToClinic Then
      SaveClinicRecords(IsTrial)
      SaveStateAgencyCaseload(IsTrial)
    Else
      SaveClinicRecords(IsTrial)
    End If
    PageIsDirty = False
    UpdateAllocations()
  End Sub

  ''' <summary>
  ''' Leaves the page without saving by asking the navigation manager to go back; unsaved edits are
  ''' not checked here.
  ''' </summary>
  Private Sub Cancel()
    EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
  End Sub

  ''' <summary>
  ''' The name is trimmed both before it is stored and before the duplicate check. Result 1 offers
  ''' an OK/Cancel overwrite, result 2 only reports an error, and any other value saves as a new
  ''' trial with Version 1.
  ''' </summary>
  Private Sub SaveNewTrialAllocation(ByVal Name As String)
    m_TrialAllocationname = Trim(Name)
    m_IsNewTrialAllocation = False
    Dim dupliacateValue = DataServicesFactory.GetFinanceDataService.IsDuplicateCaseloadTrialAllocationName(AppUser.GetStateAgencyID, Trim(Name), SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State, SelectedAgencyID)
    '0 - Not in use / 1 - Duplicate State Agency Level / 2 - Tried to save Duplicate Clinic or Local Agency Name
    If dupliacateValue = 1 Then
      ' On OK the overwrite goes through ConfirmTrialAllocationOverwrite, which saves with
      ' isNewTrialAllocation False, so existing record versions are reused.
      ShowMessageBox(String.Format(StringTable.CaseLoad.Allocation.Messages.DuplicateNameAllowed, Name),
                                    "Duplicate Name",
                                    MessageBoxButton.OkCancel,
                                    MessageBoxImage.Exclamation,
                                    AddressOf ConfirmTrialAllocationOverwrite, True)
    ElseIf dupliacateValue = 2 Then
      ShowMessageBox(String.Format(StringTable.CaseLoad.Allocation.Messages.DuplicateNameError, Name),
                                    "Duplicate Name",
                                    MessageBoxButton.OK,
                                    MessageBoxImage.Error,
                                    AddressOf ConfirmTrialAllocationError, True)
    Else
      SaveValidatedAllocation(True)
    End If
  End Sub

  ''' <summary>
  ''' Callback that does nothing: closing the error box leaves the page as it was, and nothing is
  ''' saved.
  ''' </summary>
  Private Sub ConfirmTrialAllocationError(ByVal args As MessageBoxButtonPressedEventArgs)
    Return
  End Sub

  Private Sub RetrieveTrialAllocation()
    RetrieveTrialAllocationPopup = New RetrieveTrialAllocation
    RetrieveTrialAllocationPopup.ShowPopup = True
  End Sub

  ''' <summary>
  ''' Handles SelectTrialAllocationButtonClicked. The trial name is set before the agency is
  ''' selected and UpdateAllocations runs, because every loader and total lookup passes
  ''' m_TrialAllocationname to choose trial data. State-level trials select by StateAgencyID, all
  ''' others by LocalAgencyID.
  ''' </summary>
  Private Sub OpenTrialAllocation(ByVal SelectedTrialAllocation As CaseloadTrialAllocation)
    m_TrialAllocationname = SelectedTrialAllocation.TrialAllocationName

    If SelectedTrialAllocation.IsStateAllocation Then
      FundSelectorVM.SetSelectedAgency(SelectedTrialAllocation.StateAgencyID, True)
    Else
      FundSelectorVM.SetSelectedAgency(SelectedTrialAllocation.LocalAgencyID, False)
    End If
    UpdateAllocations()
  End Sub

  ''' <summary>
  ''' Only OK proceeds. The default isNewTrialAllocation False makes the trial writers reuse each
  ''' record's current Version.
  ''' </summary>
  Private Sub ConfirmTrialAllocationOverwrite(ByVal args As MessageBoxButtonPressedEventArgs)
    If args.Result = MessageBoxResult.Ok Then
      SaveValidatedAllocation()
    End If
  End Sub
#End Region


  ''' <summary>
  ''' Navigates to the calculation manager for the caseload calculation domain with no calculation
  ''' preselected.
  ''' </summary>
  Private Sub NewCalculation()
    EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateEvent)().Publish(New Events.NavMgrNavigationPayload With {.View = "CalculationManager",
                                                                                                                                               .ViewModel = New CalculationManager(Model.Lookup.AlgorithmDomain.Domain.CaseloadCalculation)})
  End Sub

  Private Sub EditCalculation()
    ' There is nothing to edit when no calculation is chosen; otherwise the manager opens on
    ' SelectedCalculationID.
    If SelectedCalculationID = 0 Then
      Return
    End If
    EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateEvent)().Publish(New Events.NavMgrNavigationPayload With {.View = "CalculationManager",
                                                                                                                                               .ViewModel = New CalculationManager(Model.Lookup.AlgorithmDomain.Domain.CaseloadCalculation,
                                                                                                                                                                                   SelectedCalculationID)})


  End Sub

  ''' <summary>
  ''' Runs the selected algorithm for every row on a background task and shows the loading indicator
  ''' while it runs. Each row's result goes to CalculatedCaseload, which marks the row modified but
  ''' leaves AssignedCaseload unchanged.
  ''' </summary>
  Private Sub RunCalculation()
    IsPageLoading = True
    StartAsynchronousTasks({Sub()
                              Dim fundForDisplay As Nullable(Of Integer)

                              ' The Then branch is empty: any missing selection skips the whole
                              ' run, but IsPageLoading is still cleared below.
                              If SelectedCalculationID = 0 OrElse
                                SelectedFiscalYearID < 1 OrElse
                                SelectedAgencyID < 1 Then
                              Else
                                fundForDisplay = Nothing
                                ' One CaseloadAlgorithm instance is built per run and reused for
                                ' every row.
                                Dim algorithm = New CaseloadAlgorithm(SelectedCalculationID)
                                For Each _Item In AllocationItems
                                  Try
                                    ' When local agencies are the rows, the algorithm receives the
                                    ' agency ID as its second argument; when clinics are the rows,
                                    ' the ID goes third. An algorithm with placeholders of the
                                    ' other kind gets a warning instead, and that row keeps its
                                    ' previous CalculatedCaseload.
                                    If SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State And Not AssignDirectToClinic Then
                                      'Assign Over Local
                                      If algorithm.CountOfClinicPlaceholders > 0 Then
                                        ShowMessageBox(StringTable.CaseLoad.Allocation.Errors.InvalidAgencyPlaceholder,
                                                                    "Invalid Placeholders",
                                                                    MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, True)
                                      Else
                                        ' Convert.ToInt32 rounds to the nearest integer and sends
                                        ' halves to the even neighbour, so 12.5 becomes 12 and
                                        ' 13.5 becomes 14.
                                        _Item.CalculatedCaseload = Convert.ToInt32(algorithm.Execute(SelectedFiscalYearID, _Item.AgencyID, Nothing))
                                      End If
                                    Else
                                      'Assign Over Clinic
                                      If algorithm.CountOfAgencyPlaceholders > 0 Then
                                        ShowMessageBox(StringTable.CaseLoad.Allocation.Errors.InvalidClinicPlaceholder,
                                                                      "Invalid Placeholders",
                                                                      MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, True)
                                      Else
                                        _Item.CalculatedCaseload = Convert.ToInt32(algorithm.Execute(SelectedFiscalYearID, Nothing, _Item.AgencyID))
                                      End If
                                    End If
                                  Catch ex As DivideByZeroException
                                    ShowMessageBox(String.Format(StringTable.CaseLoad.Allocation.Errors.DivideByZero, _Item.Name),
                                                  "Attempted to Divide by Zero",
                                                  MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)
                                    ' A divide by zero affects only this row: it reports the row
                                    ' name, clears the calculated value, and the loop moves on to
                                    ' the next row.
                                    _Item.CalculatedCaseload = Nothing
                                  End Try
                                Next
                              End If
                              ' Reached on every path, including the skipped run.
                              IsPageLoading = False
                            End Sub})
  End Sub

  ''' <summary>
  ''' Estimates a caseload from this year's monthly participation, weighting each month by the
  ''' seasonal coefficient at the same index. For each row it multiplies month i participation by
  ''' coefficient i, ignores months where either value is zero, and stores the average. For example,
  ''' participation 100, 0, 120 with coefficients 1.1, 1.0, 0.9 gives 110 and 108, which average to
  ''' 109.
  ''' </summary>
  Private Sub AchievementReallocation()
    ' Read once, so all rows share the first row's coefficients, or twelve 1s when those are
    ' missing.
    Dim coefficientList = SeasonalFactorCoefficients
    For Each item In AllocationItems
      Dim caseloadList As New List(Of Decimal)(12)
      For count = 0 To 11
        ' Stops at the shorter of the two lists, so a row with five months of participation
        ' contributes at most five products.
        If (count >= coefficientList.Count Or count >= item.CurrentYearMonthlyParticipation.Count) Then Exit For
        If coefficientList(count) = 0 Or item.CurrentYearMonthlyParticipation(count) = 0 Then
        Else
          caseloadList.Add(item.CurrentYearMonthlyParticipation(count) * coefficientList(count))
        End If
      Next
      ' DefaultIfEmpty makes a row with no usable months average to 0 instead of throwing; the
      ' result is then rounded with Convert.ToInt32.
      item.CalculatedCaseload = Convert.ToInt32(caseloadList.DefaultIfEmpty().Average())
    Next

  End Sub
#End Region

#Region "Relay Actions"
  ''' <summary>
  ''' A clean page reloads at once and drops any open trial, so the new agency or year shows live
  ''' data. A dirty page asks before discarding edits.
  ''' </summary>
  Private Sub OnFundSelectorChanged()
    If Not PageIsDirty Then
      m_TrialAllocationname = Nothing
      UpdateAllocations()
    Else
      ShowMessageBox(StringTable.CaseLoad.Allocation.Messages.FundSelectorChanging, "Discard Changes?", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnRefreshMessageBoxClose, False)
    End If

  End Sub

  Private Sub OnRefreshMessageBoxClose(ByVal e As MessageBoxButtonPressedEventArgs)
    ' Only Yes reloads and discards the edits; No leaves the grid and the dirty flag as they are.
    If (e.Result = MessageBoxResult.Yes) Then
      UpdateAllocations()
      PageIsDirty = False
    End If
  End Sub

  ''' <summary>
  ''' Copies every row's calculated value into its assigned value, and rows without a calculated
  ''' value keep their assignment. Each copy that changes a value raises
  ''' AssignedCaseloadChangedEvent, so totals are recomputed once per changed row.
  ''' </summary>
  Private Sub AllocateAllCalculatedValues()
    For Each item In AllocationItems
      item.CopyCalculatedCaseload()
    Next
  End Sub

  ''' <summary>
  ''' Raised whenever any row's Publish setter changes the flag; the header PublishAll checkbox is
  ''' recomputed from all rows.
  ''' </summary>
  Private Sub OnPublishStatusChanged(ByVal param As Object)
    RefreshPublishAll()
    PageIsDirty = True
  End Sub

  ''' <summary>
  ''' Raised by AssignedCaseload changes, so CaseloadAllocated and CaseloadRemaining stay in step
  ''' with the grid.
  ''' </summary>
  Private Sub OnAssignedCaseloadChanged(ByVal param As Object)
    UpdateAllocatedCaseloadTotals()
    PageIsDirty = True
  End Sub
  Private Sub OnAllocationChanged(ByVal param As Object)
    PageIsDirty = True
  End Sub

  ''' <summary>
  ''' UnderThreshold holds the entered value divided by 100, so multiplying by 100 restores what the
  ''' user typed: entering 85 stores 0.85 and writes 85 to each row. The box is cleared afterwards.
  ''' </summary>
  Private Sub UnderThresholdApply()
    If Not UnderThreshold Is Nothing And Not (AllocationItems Is Nothing) Then
      Dim decimalconvert = UnderThreshold * 100
      For Each item In AllocationItems
        item.UnderThresholdPercent = decimalconvert
      Next
      UnderThreshold = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Same round trip as UnderThresholdApply: 120 is entered, 1.2 is stored, 120 is written to every
  ''' row's OverThresholdPercent, and then the box is cleared.
  ''' </summary>
  Private Sub OverThresholdApply()
    If Not OverThreshold Is Nothing And Not (AllocationItems Is Nothing) Then
      Dim decimalconvert = OverThreshold * 100
      For Each item In AllocationItems
        item.OverThresholdPercent = decimalconvert
      Next
      OverThreshold = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Hooked to the comment view model's add, edit and delete events. The allocation page turns
  ''' dirty only when that view model reports unsaved changes; the comments themselves are written
  ''' by SaveStateAgencyCaseload.
  ''' </summary>
  Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
    If (m_ThreadedCommentsVM IsNot Nothing AndAlso m_ThreadedCommentsVM.PageIsDirty) Then
      PageIsDirty = True
    End If
  End Sub

#End Region

#Region "Private Properties"
  ''' <summary>
  ''' Created lazily by ThreadedCommentsVM and kept for the life of the page.
  ''' </summary>
  Private m_ThreadedCommentsVM As ThreadedComments
  ''' <summary>
  ''' Set only by a live state-level save, and read by ThreadedCommentsVM for its thread ID.
  ''' </summary>
  Private m_StateAgencyCaseload As Model.CaseloadStateAgency
  ''' <summary>
  ''' Created once and never replaced; loaders clear and refill it in place, so bindings to
  ''' AllocationItems survive reloads.
  ''' </summary>
  Private m_AllocationItems As Tormevo.Framework.ThreadSafeObservableCollection(Of AllocationItem) = New Framework.ThreadSafeObservableCollection(Of AllocationItem)

  Private m_FundSelectorVM As FundSelector
  Private m_RetrieveTrialAllocationPopup As RetrieveTrialAllocation
  ''' <summary>
  ''' Filled once when the instance is created, including custom algorithms.
  ''' </summary>
  Private m_Calculations As Dictionary(Of Integer, String) = Model.Algorithm.GetNamesByAlgorithmDomainIDIncludeCustom(Model.Lookup.AlgorithmDomain.Domain.CaseloadCalculation)
  Private m_SelectedCalculationID As Integer
  ''' <summary>
  ''' Shown until a calculation is selected.
  ''' </summary>
  Private m_SelectedCalculationFormula As String = "N/A"
  ''' <summary>
  ''' Previous is the default, so the calculation button is the first year-dependent action
  ''' available.
  ''' </summary>
  Private m_SelectedAllocationYear As AllocationYear = AllocationYear.Previous

  ''' <summary>
  ''' The sum of assigned values and what is left of CaseloadAmount; both are recomputed only by
  ''' UpdateAllocatedCaseloadTotals.
  ''' </summary>
  Private m_CaseloadAllocated As Integer
  Private m_CaseloadRemaining As Integer

  ''' <summary>
  ''' Hold the bulk-apply boxes as fractions (the entered value divided by 100), not as percents.
  ''' </summary>
  Private m_OverThreshold As Nullable(Of Decimal)
  Private m_UnderThreshold As Nullable(Of Decimal)
  ''' <summary>
  ''' Written directly by RefreshPublishAll so it bypasses the public setter, which would push the
  ''' flag to every row.
  ''' </summary>
  Private m_PublishAll As Boolean 'False
  Private m_PublishReminderDate As Nullable(Of Date) 'Nothing

  ''' <summary>
  ''' Nothing means live data; any other value makes loads, total lookups and saves use the trial
  ''' records of that name.
  ''' </summary>
  Private m_TrialAllocationname As String
  Private m_IsNewTrialAllocation As Boolean = False

#End Region

#Region "Public Properties"
  ''' <summary>
  ''' Compares the selector's agency type directly, and is raised again after each reload.
  ''' </summary>
  Public ReadOnly Property IsStateLevel As Boolean
    Get
      Return FundSelectorVM.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.State
    End Get

  End Property

  ''' <summary>
  ''' Built on first read. It uses the state agency caseload's comment thread when one with a
  ''' non-zero ID is loaded, and otherwise starts an empty thread. The three comment events are
  ''' attached only once, because the instance is cached and never rebuilt.
  ''' </summary>
  Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
    Get
      If m_ThreadedCommentsVM Is Nothing Then
        If m_StateAgencyCaseload IsNot Nothing _
          AndAlso (m_StateAgencyCaseload.CommentThreadID.HasValue AndAlso m_StateAgencyCaseload.CommentThreadID <> 0) Then
          m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread With {.ID = m_StateAgencyCaseload.CommentThreadID})
        Else
          m_ThreadedCommentsVM = New ThreadedComments
        End If
        AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
        AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
        AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
      End If

      Return m_ThreadedCommentsVM
    End Get
  End Property

  Public ReadOnly Property AllocationItems As Framework.ThreadSafeObservableCollection(Of AllocationItem)
    Get

      Return m_AllocationItems
    End Get
  End Property

  Public ReadOnly Property Calculations As Dictionary(Of Integer, String)
    Get
      Return m_Calculations
    End Get
  End Property

  ''' <summary>
  ''' On change, the formula text is fetched once per ID and cached in FormulaCache, so switching
  ''' between calculations does not query Model.Algorithm again. Dependent flags are raised
  ''' together, and setting the same ID does nothing.
  ''' </summary>
  Public Property SelectedCalculationID As Integer
    Get
      Return m_SelectedCalculationID
    End Get
    Set(ByVal value As Integer)
      If m_SelectedCalculationID <> value Then
        m_SelectedCalculationID = value
        If FormulaCache.ContainsKey(m_SelectedCalculationID) Then
          SelectedCalculationFormula = FormulaCache.Item(m_SelectedCalculationID)
        Else
          SelectedCalculationFormula = Model.Algorithm.GetFormula(SelectedCalculationID)
          FormulaCache.Add(m_SelectedCalculationID, SelectedCalculationFormula)
        End If

        RaisePropertyChanged("SelectedCalculationID", "IsCalculationButtonEnabled", "IsCalculationSelected")
      End If

    End Set
  End Property

  Public ReadOnly Property IsCalculationSelected As Boolean
    Get
      Return SelectedCalculationID > 0
    End Get
  End Property

  ''' <summary>
  ''' The setter is private, so only SelectedCalculationID changes the formula shown.
  ''' </summary>
  Public Property SelectedCalculationFormula As String
    Get
      Return m_SelectedCalculationFormula
    End Get
    Private Set(ByVal value As String)
      m_SelectedCalculationFormula = value
      RaisePropertyChanged("SelectedCalculationFormula")
    End Set
  End Property

  ''' <summary>
  ''' Raises every flag that depends on the year so both buttons update together. There is no
  ''' equality check, so reassigning the same year still notifies.
  ''' </summary>
  Public Property SelectedAllocationYear As AllocationYear
    Get
      Return m_SelectedAllocationYear
    End Get
    Set(ByVal value As AllocationYear)
      m_SelectedAllocationYear = value
      RaisePropertyChanged("SelectedAllocationYear", "PreviousYearSelected", "CurrentYearSelected", "IsCalculationButtonEnabled", "IsAchievementReallocationEnabled")

    End Set
  End Property

  Public ReadOnly Property PreviousYearSelected As Boolean
    Get
      Return SelectedAllocationYear = AllocationYear.Previous
    End Get
  End Property

  Public ReadOnly Property CurrentYearSelected As Boolean
    Get
      Return SelectedAllocationYear = AllocationYear.Current
    End Get
  End Property

  ''' <summary>
  ''' Needs a calculation (a positive ID or a custom one), the Previous year, and at least one row.
  ''' And and AndAlso share one precedence level and group left to right, so the null test on
  ''' AllocationItems runs before Count is read.
  ''' </summary>
  Public ReadOnly Property IsCalculationButtonEnabled As Boolean
    Get
      Return (IsCalculationSelected Or IsCustomCalculationSelected) And
                    SelectedAllocationYear = AllocationYear.Previous And
                    AllocationItems IsNot Nothing AndAlso
                    AllocationItems.Count > 0
    End Get
  End Property

  ''' <summary>
  ''' Enabled only for the Current year, with at least one row, and only when the selected fiscal
  ''' year is the current fiscal year of the same year type. Choosing an earlier year therefore
  ''' disables it even with Current selected.
  ''' </summary>
  Public ReadOnly Property IsAchievementReallocationEnabled As Boolean
    Get
      Return SelectedAllocationYear = AllocationYear.Current AndAlso
             AllocationItems IsNot Nothing AndAlso
             AllocationItems.Count > 0 AndAlso
             SelectedFiscalYear IsNot Nothing AndAlso SelectedFiscalYearID = CurrentFiscalYear.ID
    End Get
  End Property

  Public ReadOnly Property FundSelectorVM As FundSelector
    Get
      Return m_FundSelectorVM
    End Get
  End Property

  ''' <summary>
  ''' Accessors over the fund selector that tolerate nulls; the ID versions return 0 when nothing is
  ''' selected, which the run and validation guards test against.
  ''' </summary>
  Public ReadOnly Property SelectedFiscalYear As Model.FiscalYear
    Get
      Return If(FundSelectorVM Is Nothing, Nothing, FundSelectorVM.SelectedFiscalYear)
    End Get
  End Property

  Public ReadOnly Property SelectedFiscalYearID As Integer
    Get
      Return If(FundSelectorVM Is Nothing OrElse FundSelectorVM.SelectedFiscalYear Is Nothing, 0, FundSelectorVM.SelectedFiscalYear.ID)
    End Get
  End Property

  Public ReadOnly Property SelectedAgencyID As Integer
    Get
      Return If(FundSelectorVM Is Nothing OrElse FundSelectorVM.SelectedAgency Is Nothing, 0, FundSelectorVM.SelectedAgency.ID)
    End Get
  End Property

  ''' <summary>
  ''' With no agency selected (ID 0) the type counts as State, so Validate then demands a positive
  ''' CaseloadAmount.
  ''' </summary>
  Public ReadOnly Property SelectedAgencyType As FundSelector.Agency.AgencyTypeEnum
    Get
      If SelectedAgencyID > 0 Then
        Return FundSelectorVM.SelectedAgency.AgencyType
      Else
        Return FundSelector.Agency.AgencyTypeEnum.State
      End If
    End Get
  End Property

  ''' <summary>
  ''' Column header: only state level without direct-to-clinic lists local agencies, and every other
  ''' case lists clinics.
  ''' </summary>
  Public ReadOnly Property AgencyTypeHeader As String
    Get
      Return If(SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State And Not AssignDirectToClinic, "Agency", "Clinic")
    End Get
  End Property

  Public Property CaseloadAllocated As Integer
    Get
      Return m_CaseloadAllocated
    End Get
    Private Set(ByVal value As Integer)
      m_CaseloadAllocated = value
      RaisePropertyChanged("CaseloadAllocated")
    End Set
  End Property

  Public Property CaseloadRemaining As Integer
    Get
      Return m_CaseloadRemaining
    End Get
    Private Set(ByVal value As Integer)
      m_CaseloadRemaining = value
      RaisePropertyChanged("CaseloadRemaining")
    End Set
  End Property

  ''' <summary>
  ''' The header flag is pushed to every row through UpdatePublishFlag, which skips the per-row
  ''' PublishStatusChangedEvent. Otherwise each row would rerun RefreshPublishAll partway through
  ''' and recompute the header from a half-updated grid.
  ''' </summary>
  Public Property PublishAll As Boolean
    Get
      Return m_PublishAll
    End Get
    Set(ByVal value As Boolean)
      If m_PublishAll <> value Then
        m_PublishAll = value
        For Each item In AllocationItems
          item.UpdatePublishFlag(m_PublishAll)
        Next
        PageIsDirty = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The reminder date is stored on each row's model, so changing it marks every row modified.
  ''' Without that, a live save, which writes only modified rows, would skip rows whose other values
  ''' were untouched.
  ''' </summary>
  Public Property PublishReminderDate As Nullable(Of Date)
    Get
      Return m_PublishReminderDate
    End Get
    Set(ByVal value As Nullable(Of Date))
      m_PublishReminderDate = value

      For Each item In AllocationItems
        item.IsModified = True
      Next
      PageIsDirty = True
      RaisePropertyChanged("PublishReminderDate")
    End Set
  End Property

  ''' <summary>
  ''' Stores the entered percent as a fraction, so 110 becomes 1.1; OverThresholdApply scales it
  ''' back up.
  ''' </summary>
  Public Property OverThreshold As Nullable(Of Decimal)
    Get
      Return m_OverThreshold
    End Get
    Set(ByVal value As Nullable(Of Decimal))
      If (value IsNot Nothing) Then
        m_OverThreshold = value / 100
      Else
        m_OverThreshold = Nothing
      End If
      RaisePropertyChanged("OverThreshold")
    End Set
  End Property

  Private m_CaseloadTotal As Integer
  ''' <summary>
  ''' Total caseload to distribute. Every set marks the page dirty and recomputes the remaining
  ''' amount, which is why reloads assign m_CaseloadTotal directly instead.
  ''' </summary>
  Public Property CaseloadAmount As Integer
    Get
      Return m_CaseloadTotal
    End Get
    Set(ByVal value As Integer)
      PageIsDirty = True
      m_CaseloadTotal = value
      RaisePropertyChanged("CaseloadAmount")
      UpdateAllocatedCaseloadTotals()
    End Set
  End Property

  ''' <summary>
  ''' A new NameEntry is created on each trial save, with SaveClicked wired to
  ''' SaveNewTrialAllocation.
  ''' </summary>
  Private m_NameEntryPopup As NameEntry
  Public Property NameEntryPopup As NameEntry
    Get
      Return m_NameEntryPopup
    End Get
    Private Set(ByVal value As NameEntry)
      m_NameEntryPopup = value
      RaisePropertyChanged("NameEntryPopup")
    End Set
  End Property

  ''' <summary>
  ''' A new popup is created each time RetrieveTrialCommand runs.
  ''' </summary>
  Public Property RetrieveTrialAllocationPopup As RetrieveTrialAllocation
    Get
      Return m_RetrieveTrialAllocationPopup
    End Get
    Private Set(value As RetrieveTrialAllocation)
      m_RetrieveTrialAllocationPopup = value
      RaisePropertyChanged("RetrieveTrialAllocationPopup")
    End Set
  End Property

  ''' <summary>
  ''' Uses the same fraction storage as OverThreshold, so an entered 80 becomes 0.8.
  ''' </summary>
  Public Property UnderThreshold As Decimal?
    Get
      Return m_UnderThreshold
    End Get
    Set(ByVal value As Nullable(Of Decimal))
      If (value IsNot Nothing) Then
        m_UnderThreshold = value / 100
      Else
        m_UnderThreshold = Nothing
      End If
      RaisePropertyChanged("UnderThreshold")
    End Set
  End Property

  ''' <summary>
  ''' Uses the first row's seasonal coefficients for all rows. When there are no rows, or that list
  ''' is null or empty, it returns twelve coefficients of 1, which makes AchievementReallocation a
  ''' plain average of the non-zero months.
  ''' </summary>
  Private ReadOnly Property SeasonalFactorCoefficients As List(Of Decimal)
    Get
      Dim coefficientCollection As List(Of Decimal) = Nothing
      If AllocationItems IsNot Nothing AndAlso AllocationItems.Count > 0 Then
        coefficientCollection = AllocationItems.First.CurrentYearMonthlyCaseloadSeasonalCoefficient
      End If
      If coefficientCollection Is Nothing OrElse coefficientCollection.Count = 0 Then
        coefficientCollection = New List(Of Decimal)(12)
        For count = 0 To 11
          coefficientCollection.Add(1)
        Next
      End If
      Return coefficientCollection
    End Get
  End Property

  ''' <summary>
  ''' The current fiscal year for the selected year's type, or Nothing when no year is selected;
  ''' IsAchievementReallocationEnabled compares it by ID.
  ''' </summary>
  Private ReadOnly Property CurrentFiscalYear As Model.FiscalYear
    Get
      If SelectedFiscalYear IsNot Nothing Then
        Return Model.FiscalYear.GetCurrent(SelectedFiscalYear.YearTypeID)
      Else
        Return Nothing
      End If
    End Get
  End Property

  ''' <summary>
  ''' Formula text by calculation ID, filled lazily by SelectedCalculationID and kept for the life
  ''' of the page.
  ''' </summary>
  Private Property FormulaCache As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)

#End Region

#Region "Private Methods"

#Region "Updates"
  ''' <summary>
  ''' Reloads rows and totals for the selector's agency and fiscal year, honouring
  ''' m_TrialAllocationname. Totals are written to m_CaseloadTotal rather than CaseloadAmount so
  ''' that a reload does not mark the page dirty; CaseloadAmount is announced at the end instead.
  ''' </summary>
  Private Sub UpdateAllocations()
    IsPageLoading = True
    If FundSelectorVM.SelectedAgency IsNot Nothing And FundSelectorVM.SelectedFiscalYear IsNot Nothing Then
      ShowValidationErrorSummaryPopup = False
      ClearAllValidationErrors()
      Dim agencyAgencyID = FundSelectorVM.SelectedAgency.ID
      Dim fiscalYearID = FundSelectorVM.SelectedFiscalYear.ID
      ' State level: the rows are local agencies or, with direct-to-clinic, all of the state's
      ' clinics, measured against the state agency's total. The trial lookup returns a tuple whose
      ' first item is the amount.
      If FundSelectorVM.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.State Then

        If Not AssignDirectToClinic Then
          LoadLocalAgencyRecords(agencyAgencyID, fiscalYearID)
        Else
          LoadAllClinicRecords(agencyAgencyID, fiscalYearID)
        End If
        If Not m_TrialAllocationname Is Nothing Then
          m_CaseloadTotal = Model.CaseloadTrialStateAgency.GetCaseloadAssignmentValue(agencyAgencyID, fiscalYearID, m_TrialAllocationname).Item1
        Else
          m_CaseloadTotal = Model.CaseloadStateAgency.GetCaseloadAssignmentValue(agencyAgencyID, fiscalYearID)
        End If

        ' No outside clinic caseload applies at state level.
        ClinicAssignedCaseload = 0
      ElseIf FundSelectorVM.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.Local Then

        ' Local level: the rows are the agency's own clinics. Without direct-to-clinic, the total
        ' is the local agency's own assignment.
        LoadClinicRecords(agencyAgencyID, fiscalYearID)
        If Not AssignDirectToClinic Then
          If m_TrialAllocationname Is Nothing Then
            m_CaseloadTotal = Model.CaseloadLocalAgency.GetCaseloadAssignment(agencyAgencyID, fiscalYearID)
          Else
            m_CaseloadTotal = Model.CaseloadTrialLocalAgency.GetCaseloadAssignment(agencyAgencyID, fiscalYearID, m_TrialAllocationname)
          End If
        Else
          ' With direct-to-clinic, the local page shares the parent state's total, so the caseload
          ' of clinics outside this agency is fetched too and later added in
          ' UpdateAllocatedCaseloadTotals.
          If m_TrialAllocationname Is Nothing Then
            m_CaseloadTotal = Model.CaseloadStateAgency.GetCaseloadAssignmentValue(Model.LocalAgency.GetLocalAgency(agencyAgencyID).StateAgencyID, fiscalYearID)
            ClinicAssignedCaseload = Model.CaseloadClinic.GetCaseloadAllocationExcludingLocalAgency(agencyAgencyID, fiscalYearID)
          Else
            m_CaseloadTotal = Model.CaseloadTrialStateAgency.GetCaseloadAssignmentValue(Model.LocalAgency.GetLocalAgency(agencyAgencyID).StateAgencyID, fiscalYearID, m_TrialAllocationname).Item1
            ClinicAssignedCaseload = Model.CaseloadTrialClinic.GetCaseloadAllocationExcludingLocalAgency(agencyAgencyID, fiscalYearID, m_TrialAllocationname)
          End If

        End If
      End If
      UpdateAllocatedCaseloadTotals()
    Else
      ' With no agency or year, the grid is emptied so stale rows are no longer shown.
      AllocationItems.Clear()
    End If
    ' Runs on both paths, so the header checkbox and the dependent flags match the new rows.
    RefreshPublishAll()
    RaisePropertyChanged("IsAchievementReallocationEnabled", "AgencyTypeHeader", "CaseloadAmount", "IsStateLevel")
    IsPageLoading = False
  End Sub

  ''' <summary>
  ''' CaseloadAllocated sums the non-null assigned values; at local level with direct-to-clinic it
  ''' also adds the outside clinics. For example, a state total of 1000, this agency's clinics at
  ''' 300 and other clinics at 500 give allocated 800 and remaining 200. Remaining may go negative,
  ''' which Validate rejects when the total is positive.
  ''' </summary>
  Private Sub UpdateAllocatedCaseloadTotals()
    CaseloadAllocated = (From _Item In AllocationItems
                        Where _Item.AssignedCaseload IsNot Nothing
                        Select _Item.AssignedCaseload).Sum
    If SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.Local And AssignDirectToClinic Then
      CaseloadAllocated += ClinicAssignedCaseload
    End If
    CaseloadRemaining = CaseloadAmount - CaseloadAllocated
  End Sub

#Region "Load"
  ''' <summary>
  ''' Rows are replaced in order of the local agencies' AlternateId. The reminder date is the
  ''' earliest non-null one among the records, or Nothing if none has one. It is written to the
  ''' field so that loading does not mark rows modified, and then announced.
  ''' </summary>
  Private Sub LoadLocalAgencyRecords(ByVal stateAgencyID As Integer, ByVal fiscalYearID As Integer)
    Dim caseloadRecords = Model.CaseloadLocalAgency.GetByStateAgencyIDWithPriorYearData(stateAgencyID, fiscalYearID, m_TrialAllocationname)
    AllocationItems.Clear()
    For Each _Caseload In caseloadRecords.OrderBy(Function(o) o.LocalAgency.AlternateId)
      AllocationItems.Add(New LocalAgencyAllocationItem(_Caseload))
    Next
    m_PublishReminderDate = caseloadRecords _
      .Where(Function(_Caseload) _Caseload.PublishReminderDate IsNot Nothing) _
      .OrderBy(Function(_Caseload) _Caseload.PublishReminderDate) _
      .Select(Function(_Caseload) _Caseload.PublishReminderDate) _
      .FirstOrDefault
    RaisePropertyChanged("PublishReminderDate")

  End Sub

  ''' <summary>
  ''' Same as LoadLocalAgencyRecords, but for every clinic of the state agency, ordered by clinic
  ''' AlternateId.
  ''' </summary>
  Private Sub LoadAllClinicRecords(ByVal stateAgencyID As Integer, ByVal fiscalYearID As Integer)
    Dim caseloadRecords = Model.CaseloadClinic.GetByStateAgencyIDWithPriorYearData(stateAgencyID, fiscalYearID, m_TrialAllocationname)
    AllocationItems.Clear()
    For Each _Caseload In caseloadRecords.OrderBy(Function(o) o.Clinic.AlternateId)
      AllocationItems.Add(New ClinicAllocationItem(_Caseload))
    Next
    m_PublishReminderDate = caseloadRecords _
      .Where(Function(_Caseload) _Caseload.PublishReminderDate IsNot Nothing) _
      .OrderBy(Function(_Caseload) _Caseload.PublishReminderDate) _
      .Select(Function(_Caseload) _Caseload.PublishReminderDate) _
      .FirstOrDefault
    RaisePropertyChanged("PublishReminderDate")
  End Sub

  ''' <summary>
  ''' Loads the clinics of one local agency in the order the model returns them; the reminder date
  ''' rule matches the other loaders.
  ''' </summary>
  Private Sub LoadClinicRecords(ByVal localAgencyID As Integer, ByVal fiscalYearID As Integer)
    Dim caseloadRecords = Model.CaseloadClinic.GetByLocalAgencyIDWithPriorYearData(localAgencyID, fiscalYearID, m_TrialAllocationname)
    AllocationItems.Clear()
    For Each _Caseload As Model.CaseloadClinic In caseloadRecords
      AllocationItems.Add(New ClinicAllocationItem(_Caseload))
    Next

    m_PublishReminderDate = caseloadRecords _
     .Where(Function(_Caseload) _Caseload.PublishReminderDate IsNot Nothing) _
     .OrderBy(Function(_Caseload) _Caseload.PublishReminderDate) _
     .Select(Function(_Caseload) _Caseload.PublishReminderDate) _
     .FirstOrDefault
    RaisePropertyChanged("PublishReminderDate")
  End Sub

#End Region

#Region "Save"
  ''' <summary>
  ''' Trial saves copy every row that has an assigned value into a new trial record named
  ''' m_TrialAllocationname, whether or not the row changed. Live saves write only modified rows
  ''' that have an assigned value. Either way, the page reminder date is stamped on each model
  ''' first, and an empty list posts the nothing-saved message instead of calling the store.
  ''' </summary>
  Private Sub SaveLocalAgencyRecords(ByVal IsTrialAllocation As Boolean)
    If IsTrialAllocation Then
      Dim list = New List(Of Model.CaseloadTrialLocalAgency)(AllocationItems.Count)
      For Each _Item In AllocationItems
        If (_Item.AssignedCaseload IsNot Nothing) Then
          ' CaseloadModel pushes the row's publish flag, calculated and assigned values and
          ' thresholds into the wrapped model before returning it, so the copy below sees the
          ' current edits.
          Dim _Caseload = DirectCast(_Item, LocalAgencyAllocationItem).CaseloadModel
          _Caseload.PublishReminderDate = PublishReminderDate
          Dim _TrialLocalCaseload As New Model.CaseloadTrialLocalAgency
          _TrialLocalCaseload.ID = _Caseload.ID
          _TrialLocalCaseload.LocalAgencyID = _Caseload.LocalAgencyID
          _TrialLocalCaseload.FiscalYearID = _Caseload.FiscalYearID
          _TrialLocalCaseload.CalculatedCaseloadAmount = _Caseload.CalculatedCaseloadAmount
          _TrialLocalCaseload.CaseloadAmount = _Caseload.CaseloadAmount
          _TrialLocalCaseload.CurrentYearMonthlyCaseloadSeasonalCoefficient = _Caseload.CurrentYearMonthlyCaseloadSeasonalCoefficient
          _TrialLocalCaseload.CurrentYearMonthlyParticipation = _Caseload.CurrentYearMonthlyParticipation
          _TrialLocalCaseload.PriorYearCaseload = _Caseload.PriorYearCaseload
          _TrialLocalCaseload.FiscalYear = _Caseload.FiscalYear
          _TrialLocalCaseload.IsPublished = _Caseload.IsPublished
          _TrialLocalCaseload.OverThresholdPercent = _Caseload.OverThresholdPercent
          _TrialLocalCaseload.PriorYearCaseload = _Caseload.PriorYearCaseload
          _TrialLocalCaseload.PriorYearParticipation = _Caseload.PriorYearParticipation
          _TrialLocalCaseload.PublishReminderDate = _Caseload.PublishReminderDate
          _TrialLocalCaseload.UnderThresholdPercent = _Caseload.UnderThresholdPercent
          ' Version 1 for a new trial name, otherwise the live record's version. IIf evaluates
          ' both arguments and returns Object, which is converted on assignment.
          _TrialLocalCaseload.Version = IIf(Not m_IsNewTrialAllocation, _Caseload.Version, 1)
          _TrialLocalCaseload.TrialAllocationName = m_TrialAllocationname
          list.Add(_TrialLocalCaseload)
        End If
      Next
      If list.Count > 0 Then
        Model.CaseloadTrialLocalAgency.SaveList(list)
        PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.SavedSuccess)
      Else
        PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.NoneSaved)
      End If
    Else
      Dim list As New List(Of Model.CaseloadLocalAgency)(AllocationItems.Count)
      For Each _Item In AllocationItems
        If (_Item.AssignedCaseload IsNot Nothing AndAlso _Item.IsModified) Then
          Dim _Caseload = DirectCast(_Item, LocalAgencyAllocationItem).CaseloadModel
          _Caseload.PublishReminderDate = PublishReminderDate
          list.Add(_Caseload)
        End If
      Next
      If list.Count > 0 Then
        Model.CaseloadLocalAgency.SaveList(list)
        PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.SavedSuccess)
      Else
        PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.NoneSaved)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Clinic counterpart of SaveLocalAgencyRecords, with the same trial and live selection rules.
  ''' The store call depends on configuration: direct-to-clinic uses SaveList, otherwise
  ''' SaveListAndLocalAgencyCaseload.
  ''' </summary>
  Private Sub SaveClinicRecords(ByVal IsTrialAllocation As Boolean)
    If IsTrialAllocation Then
      Dim list = New List(Of Model.CaseloadTrialClinic)(AllocationItems.Count)
      For Each _Item In AllocationItems
        If (_Item.AssignedCaseload IsNot Nothing) Then
          Dim _Caseload = DirectCast(_Item, ClinicAllocationItem).CaseloadModel
          _Caseload.PublishReminderDate = PublishReminderDate
          Dim _TrialClinicCaseload As New Model.CaseloadTrialClinic
          _TrialClinicCaseload.ID = _Caseload.ID
          _TrialClinicCaseload.ClinicID = _Caseload.ClinicID
          _TrialClinicCaseload.FiscalYearID = _Caseload.FiscalYearID
          _TrialClinicCaseload.CalculatedCaseloadAmount = _Caseload.CalculatedCaseloadAmount
          _TrialClinicCaseload.CaseloadAmount = _Caseload.CaseloadAmount
          _TrialClinicCaseload.CurrentYearMonthlyCaseloadSeasonalCoefficient = _Caseload.CurrentYearMonthlyCaseloadSeasonalCoefficient
          _TrialClinicCaseload.CurrentYearMonthlyParticipation = _Caseload.CurrentYearMonthlyParticipation
          _TrialClinicCaseload.PriorYearCaseload = _Caseload.PriorYearCaseload
          _TrialClinicCaseload.FiscalYear = _Caseload.FiscalYear
          _TrialClinicCaseload.IsPublished = _Caseload.IsPublished
          _TrialClinicCaseload.OverThresholdPercent = _Caseload.OverThresholdPercent
          _TrialClinicCaseload.PriorYearCaseload = _Caseload.PriorYearCaseload
          _TrialClinicCaseload.PriorYearParticipation = _Caseload.PriorYearParticipation
          _TrialClinicCaseload.PublishReminderDate = _Caseload.PublishReminderDate
          _TrialClinicCaseload.UnderThresholdPercent = _Caseload.UnderThresholdPercent
          _TrialClinicCaseload.Version = IIf(Not m_IsNewTrialAllocation, _Caseload.Version, 1)
          _TrialClinicCaseload.TrialAllocationName = m_TrialAllocationname

          list.Add(_TrialClinicCaseload)
        End If
      Next
      If list.Count > 0 Then
        If AssignDirectToClinic Then
          Model.CaseloadTrialClinic.SaveList(list, Nothing)
        Else
          Model.CaseloadTrialClinic.SaveListAndLocalAgencyCaseload(list, Nothing)
        End If
        PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.SavedSuccess)
      Else
        PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.NoneSaved)
      End If
    Else
      Dim list As New List(Of Model.CaseloadClinic)(AllocationItems.Count)
      For Each _Item In AllocationItems
        If (_Item.IsModified And _Item.AssignedCaseload IsNot Nothing) Then
          Dim _Caseload = DirectCast(_Item, ClinicAllocationItem).CaseloadModel
          _Caseload.PublishReminderDate = PublishReminderDate
          list.Add(_Caseload)
        End If
      Next
      If list.Count > 0 Then
        If AssignDirectToClinic Then
          Model.CaseloadClinic.SaveList(list)
        Else
          Model.CaseloadClinic.SaveListAndLocalAgencyCaseload(list)
        End If
        PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.SavedSuccess)
      Else
        PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.NoneSaved)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Writes the state agency total as a new record with Version 1, for both trial and live saves.
  ''' The comment thread is saved first, and its ID goes on the record only when SaveCommentThread
  ''' returns True. Reading ThreadedCommentsVM here creates the comments view model if the page
  ''' never displayed it.
  ''' </summary>
  Private Sub SaveStateAgencyCaseload(ByVal IsTrialAllocation As Boolean)
    Dim trialAllocation As Model.CaseloadTrialStateAgency

    If IsTrialAllocation Then
      trialAllocation = New Model.CaseloadTrialStateAgency

      trialAllocation.CaseloadAmount = CaseloadAmount
      trialAllocation.FiscalYearID = SelectedFiscalYearID
      trialAllocation.StateAgencyID = SelectedAgencyID
      trialAllocation.Version = 1
      trialAllocation.TrialAllocationName = m_TrialAllocationname
      Dim newCommnetThread As Boolean = ThreadedCommentsVM.SaveCommentThread(False)
      If (newCommnetThread) Then
        'Cache the commentThreadID on the object it's CommentThreadID
        trialAllocation.CommentThreadID = ThreadedCommentsVM.CommentThreadID
      End If
      Model.CaseloadTrialStateAgency.Save(trialAllocation)
      PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.TrialStateSavedSuccess)
    Else
      ' The live record replaces m_StateAgencyCaseload, which ThreadedCommentsVM reads for a
      ' thread ID only while it has not yet been created.
      m_StateAgencyCaseload = New Model.CaseloadStateAgency
      m_StateAgencyCaseload.CaseloadAmount = CaseloadAmount
      m_StateAgencyCaseload.FiscalYearID = SelectedFiscalYearID
      m_StateAgencyCaseload.StateAgencyID = SelectedAgencyID
      m_StateAgencyCaseload.Version = 1
      Dim newCommnetThread As Boolean = ThreadedCommentsVM.SaveCommentThread(False)
      If (newCommnetThread) Then
        'Cache the commentThreadID on the object it's CommentThreadID
        m_StateAgencyCaseload.CommentThreadID = ThreadedCommentsVM.CommentThreadID
      End If
      Model.CaseloadStateAgency.Save(m_StateAgencyCaseload)
      PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.StateSavedSuccess)
    End If


  End Sub
#End Region

#End Region


#Region "Validation"
  ''' <summary>
  ''' Collects errors through AddValidationError. Save checks IsValid afterwards, so every rule here
  ''' blocks saving. Row rules apply only to rows that have an assigned value.
  ''' </summary>
  Private Sub Validate()
    If SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State And CaseloadAmount <= 0 Then
      AddValidationError("CaseloadAllocated",
                         StringTable.CaseLoad.Allocation.Errors.CaseloadRequired,
                         MessageType.Erratum)
    End If
    ' Over-allocation: with a total of 1000 and 1050 allocated, remaining is -50 and this rule
    ' fires. A zero total skips the check.
    If CaseloadAmount > 0 And CaseloadRemaining < 0 Then
      AddValidationError("CaseloadAllocated",
                         String.Format(StringTable.CaseLoad.Allocation.Errors.AllocationOutOfRange, CaseloadAmount.ToString),
                         MessageType.Erratum)
    End If
    For Each _Item In AllocationItems
      If _Item.AssignedCaseload IsNot Nothing Then
        If _Item.AssignedCaseload < 0 Then
          AddValidationError("AssignedCaseload",
                             String.Format(StringTable.CaseLoad.Allocation.Errors.NegativeAllocation, _Item.Name),
                             MessageType.Erratum)
        End If

        ' The over threshold must be at least 100, so 95 fails and 100 passes.
        If _Item.OverThresholdPercent IsNot Nothing AndAlso
          _Item.OverThresholdPercent < 100 Then
          AddValidationError("OverThresholdPercent",
                             String.Format(StringTable.CaseLoad.Allocation.Errors.OverThresholdOutOfRange, _Item.Name),
                             MessageType.Erratum)
        End If

        ' The under threshold must lie between 0 and 100 inclusive.
        If _Item.UnderThresholdPercent IsNot Nothing AndAlso
           (_Item.UnderThresholdPercent < 0 _
            Or _Item.UnderThresholdPercent > 100) Then
          AddValidationError("UnderThresholdPercent",
                             String.Format(StringTable.CaseLoad.Allocation.Errors.UnderThresholdOutOfRange, _Item.Name),
                             MessageType.Erratum)
        End If

        ' Over must not be below under; over 100 with under 100 passes.
        If _Item.OverThresholdPercent IsNot Nothing And _Item.UnderThresholdPercent IsNot Nothing AndAlso
           _Item.OverThresholdPercent < _Item.UnderThresholdPercent Then
          AddValidationError("ThresholdPercent",
                             String.Format(StringTable.CaseLoad.Allocation.Errors.OverUnderThresholdOutOfRange, _Item.Name),
                             MessageType.Erratum)
        End If
      End If
    Next
    ' If any row with a positive assignment is unpublished, a reminder date is required and must
    ' fall after today, so a date equal to today fails.
    If (From _Item In AllocationItems
        Where Not _Item.Publish And (_Item.AssignedCaseload IsNot Nothing AndAlso _Item.AssignedCaseload > 0)
        Select _Item).Count > 0 Then
      If PublishReminderDate Is Nothing Then
        AddValidationError("PublishReminderDate", StringTable.CaseLoad.Allocation.Errors.ReminderDateNull, MessageType.Erratum)
      End If
      If (PublishReminderDate IsNot Nothing AndAlso
          PublishReminderDate <= TormevoDate.Today.Date) Then
        AddValidationError("PublishReminderDate", StringTable.CaseLoad.Allocation.Errors.ReminderDateOutOfRange, MessageType.Erratum)
      End If

    End If
  End Sub
#End Region

  ''' <summary>
  ''' True only when there is at least one row and every row is published, so an empty grid shows
  ''' unchecked. The field is written directly so the rows are not touched.
  ''' </summary>
  Private Sub RefreshPublishAll()
    m_PublishAll = AllocationItems.Count > 0 AndAlso (From o In AllocationItems Where o.Publish).Count = AllocationItems.Count
    RaisePropertyChanged("PublishAll")
  End Sub

#End Region

#Region "public classes"
  ''' <summary>
  ''' Events with no payload, published by AllocationItem setters and handled by the page: publish
  ''' change here, threshold change and assigned value change below.
  ''' </summary>
  Public Class PublishStatusChangedEvent
    Inherits CompositePresentationEvent(Of Object)
  End Class

  Public Class AllocationChangedEvent
    Inherits CompositePresentationEvent(Of Object)
  End Class

  Public Class AssignedCaseloadChangedEvent
    Inherits CompositePresentationEvent(Of Object)
  End Class
#End Region

#Region "AllocationItem Classes"
  ''' <summary>
  ''' Row view model shared by local agency and clinic rows. Subclass constructors fill the fields
  ''' directly so that loading does not mark the row modified, while the public setters set
  ''' IsModified and publish the page events. Counts of zero or less show as Nothing through the
  ''' ...Value properties.
  ''' </summary>
  Public MustInherit Class AllocationItem
    Inherits ViewModelBase

    ''' <summary>
    ''' Read by live saves to decide which rows to write. It is never reset here, because the page
    ''' builds new rows on each reload after a save.
    ''' </summary>
    Protected Friend Property IsModified As Boolean = False


    Protected Sub New()

    End Sub


    Private m_ID As Integer
    Public Property ID As Integer
      Get
        Return m_ID
      End Get
      Protected Set(ByVal value As Integer)
        m_ID = value
      End Set
    End Property

    Private m_AgencyID As Integer
    Public Property AgencyID As Integer
      Get
        Return m_AgencyID
      End Get
      Protected Set(ByVal value As Integer)
        m_AgencyID = value
      End Set
    End Property

    Private m_Name As String
    Public Property Name As String
      Get
        Return m_Name
      End Get
      Protected Set(ByVal value As String)
        m_Name = value
      End Set
    End Property

    ''' <summary>
    ''' Protected so that subclass constructors can set the loaded flag without raising
    ''' PublishStatusChangedEvent.
    ''' </summary>
    Protected m_Publish As Boolean
    Public Property Publish As Boolean
      Get
        Return m_Publish
      End Get
      Set(ByVal value As Boolean)
        ' Only a real change marks the row and notifies the page, which then refreshes PublishAll
        ' and sets the dirty flag.
        If m_Publish <> value Then
          m_Publish = value
          IsModified = True
          ' Published after the field changes, so RefreshPublishAll counts the new flag.
          EventAggregatorservice.EventService.GetEvent(Of PublishStatusChangedEvent)().Publish(Nothing)
        End If

      End Set
    End Property

    Private m_PriorYearCaseload As Integer
    Public Property PriorYearCaseload As Integer
      Get
        Return m_PriorYearCaseload
      End Get
      Protected Set(ByVal value As Integer)
        m_PriorYearCaseload = value
      End Set
    End Property

    ''' <summary>
    ''' Zero or negative counts display as blank rather than 0.
    ''' </summary>
    Public ReadOnly Property PriorYearCaseloadValue As Integer?
      Get
        If PriorYearCaseload > 0 Then
          Return PriorYearCaseload
        Else
          Return Nothing
        End If
      End Get
    End Property

    Private m_PriorYearParticipation As Integer
    Public Property PriorYearParticipation As Integer
      Get
        Return m_PriorYearParticipation
      End Get
      Protected Set(ByVal value As Integer)
        m_PriorYearParticipation = value
      End Set
    End Property

    Public ReadOnly Property PriorYearParticipationValue As Integer?
      Get
        If PriorYearParticipation > 0 Then
          Return PriorYearParticipation
        Else
          Return Nothing
        End If
      End Get
    End Property

    ''' <summary>
    ''' Participation divided by caseload, as a Double, so 450 of 500 gives 0.9. Blank when either
    ''' value is not positive, which also avoids dividing by zero.
    ''' </summary>
    Public ReadOnly Property PriorYearAchievement As Double?
      Get
        If PriorYearCaseload > 0 And PriorYearParticipation > 0 Then
          Return PriorYearParticipation / PriorYearCaseload
        Else
          Return Nothing
        End If
      End Get
    End Property

    ''' <summary>
    ''' Monthly lists read by AchievementReallocation from index 0 onward; the page does not assume
    ''' they have twelve entries.
    ''' </summary>
    Private m_CurrentYearMonthlyParticipation As List(Of Integer)
    Public Property CurrentYearMonthlyParticipation As List(Of Integer)
      Get
        Return m_CurrentYearMonthlyParticipation
      End Get
      Protected Set(ByVal value As List(Of Integer))
        m_CurrentYearMonthlyParticipation = value
      End Set
    End Property

    Private m_CurrentYearMonthlyCaseloadSeasonalCoefficient As List(Of Decimal)
    Public Property CurrentYearMonthlyCaseloadSeasonalCoefficient As List(Of Decimal)
      Get
        Return m_CurrentYearMonthlyCaseloadSeasonalCoefficient
      End Get
      Protected Set(ByVal value As List(Of Decimal))
        m_CurrentYearMonthlyCaseloadSeasonalCoefficient = value
      End Set
    End Property

    Private m_CurrentYearCaseload As Integer
    Public Property CurrentYearCaseload As Integer
      Get
        Return m_CurrentYearCaseload
      End Get
      Protected Set(ByVal value As Integer)
        m_CurrentYearCaseload = value
      End Set
    End Property

    Public ReadOnly Property CurrentYearCaseloadValue As Integer?
      Get
        If CurrentYearCaseload > 0 Then
          Return CurrentYearCaseload
        Else
          Return Nothing
        End If
      End Get
    End Property

    Private m_CurrentYearParticipation As Integer
    Public Property CurrentYearParticipation As Integer
      Get
        Return m_CurrentYearParticipation
      End Get
      Protected Set(ByVal value As Integer)
        m_CurrentYearParticipation = value
      End Set
    End Property

    Public ReadOnly Property CurrentYearParticipationValue As Integer?
      Get
        If CurrentYearParticipation > 0 Then
          Return CurrentYearParticipation
        Else
          Return Nothing
        End If
      End Get
    End Property
    Public ReadOnly Property CurrentYearAchievement As Double?
      Get
        If CurrentYearCaseload > 0 And CurrentYearParticipation > 0 Then
          Return CurrentYearParticipation / CurrentYearCaseload
        Else
          Return Nothing
        End If
      End Get
    End Property

    ''' <summary>
    ''' Protected so constructors can load it silently. The setter is Protected Friend so the page
    ''' can write run results, and it always marks the row modified, even for an equal value.
    ''' </summary>
    Protected m_CalculatedCaseload As Integer?
    Public Property CalculatedCaseload As Integer?
      Get
        Return m_CalculatedCaseload
      End Get
      Protected Friend Set(ByVal value As Integer?)
        m_CalculatedCaseload = value
        IsModified = True
        RaisePropertyChanged("CalculatedCaseload")
      End Set
    End Property

    Protected m_AssignedCaseload As Integer?
    Public Property AssignedCaseload As Integer?
      Get
        Return m_AssignedCaseload
      End Get
      Set(ByVal value As Integer?)
        ' Counts as a change when exactly one side is Nothing or both sides hold different values,
        ' so Nothing to 0 is a change but 5 to 5 is not. Only then is the row marked and the
        ' totals event raised.
        If (m_AssignedCaseload Is Nothing) <> (value Is Nothing) _
            OrElse
          (m_AssignedCaseload IsNot Nothing AndAlso value IsNot Nothing AndAlso m_AssignedCaseload <> value) Then
          m_AssignedCaseload = value
          IsModified = True
          RaisePropertyChanged("AssignedCaseload")
          ' Published after the field is set, so the page's totals handler sums the new value.
          EventAggregatorservice.EventService.GetEvent(Of AssignedCaseloadChangedEvent)().Publish(Nothing)
        End If
      End Set
    End Property

    Protected m_OverThresholdPercent As Nullable(Of Decimal)
    Public Property OverThresholdPercent As Nullable(Of Decimal)
      Get
        Return m_OverThresholdPercent
      End Get
      Set(ByVal value As Nullable(Of Decimal))
        ' There is no equality check: every set, including a bulk apply with the same value, marks
        ' the row modified and makes the page dirty.
        m_OverThresholdPercent = value
        IsModified = True
        EventAggregatorservice.EventService.GetEvent(Of AllocationChangedEvent)().Publish(Nothing)
        RaisePropertyChanged("OverThresholdPercent", "OverThresholdPercentEntry")


      End Set
    End Property
    Public Property OverThresholdPercentEntry As Nullable(Of Decimal)
      Get
        ' Returns the percent as a fraction, so 125 gives 1.25, and passes Nothing through; writes
        ' go to OverThresholdPercent as given.
        Return If(OverThresholdPercent.HasValue, OverThresholdPercent.Value / 100, OverThresholdPercent)
      End Get
      Set(value As Nullable(Of Decimal))
        OverThresholdPercent = value
      End Set
    End Property

    Protected m_UnderThresholdPercent As Nullable(Of Decimal)
    Public Property UnderThresholdPercent As Nullable(Of Decimal)
      Get
        Return m_UnderThresholdPercent
      End Get
      Set(ByVal value As Nullable(Of Decimal))
        m_UnderThresholdPercent = value
        IsModified = True
        EventAggregatorservice.EventService.GetEvent(Of AllocationChangedEvent)().Publish(Nothing)
        RaisePropertyChanged("UnderThresholdPercent", "UnderThresholdPercentEntry")
      End Set
    End Property
    ''' <summary>
    ''' Same fraction view as OverThresholdPercentEntry, for the under threshold.
    ''' </summary>
    Public Property UnderThresholdPercentEntry As Nullable(Of Decimal)
      Get
        Return If(UnderThresholdPercent.HasValue, UnderThresholdPercent.Value / 100, UnderThresholdPercent)
      End Get
      Set(value As Nullable(Of Decimal))
        UnderThresholdPercent = value
      End Set
    End Property

#Region "Commands"

    ''' <summary>
    ''' Per-row copy command; a new RelayCommand is returned on each read, with no CanExecute guard.
    ''' </summary>
    Public ReadOnly Property AllocateCalculatedValueCommand As ICommand
      Get
        Return New RelayCommand(AddressOf AllocateCalculatedValue)
      End Get
    End Property

    Private Sub AllocateCalculatedValue(o As Object)
      CopyCalculatedCaseload()
    End Sub

    ''' <summary>
    ''' Leaves AssignedCaseload alone when there is no calculated value, so rows that failed or were
    ''' never run keep their assignment.
    ''' </summary>
    Public Sub CopyCalculatedCaseload()
      If Me.CalculatedCaseload IsNot Nothing Then _
        Me.AssignedCaseload = Me.CalculatedCaseload
    End Sub


#End Region

    ''' <summary>
    ''' Sets the flag without raising PublishStatusChangedEvent, for PublishAll's bulk update, but
    ''' still marks the row modified so a live save writes it.
    ''' </summary>
    Protected Friend Sub UpdatePublishFlag(ByVal flag As Boolean)
      m_Publish = flag
      IsModified = True
      RaisePropertyChanged("Publish")
    End Sub
  End Class

  ''' <summary>
  ''' Row for one local agency; it keeps the model record it was built from and writes edits back
  ''' into it through CaseloadModel.
  ''' </summary>
  Public Class LocalAgencyAllocationItem
    Inherits AllocationItem

    Private Property ModelObject As Model.CaseloadLocalAgency

    Public Sub New(ByVal model As Model.CaseloadLocalAgency)
      ModelObject = model
      ID = model.ID
      AgencyID = model.LocalAgencyID
      Name = model.LocalAgency.AlternateId & " - " & model.LocalAgency.LocalAgencyName
      m_Publish = model.IsPublished

      PriorYearCaseload = model.PriorYearCaseload
      PriorYearParticipation = model.PriorYearParticipation
      CurrentYearCaseload = model.CaseloadAmount
      ' Yearly participation is the integer average of the monthly list. An empty list averages to
      ' 0 through DefaultIfEmpty, and CInt rounds halves to even, so months of 10 and 11 average
      ' 10.5 and become 10.
      CurrentYearParticipation = If(model.CurrentYearMonthlyParticipation IsNot Nothing,
                                    CInt(model.CurrentYearMonthlyParticipation.DefaultIfEmpty().Average()),
                                    0)
      CurrentYearMonthlyParticipation = model.CurrentYearMonthlyParticipation
      CurrentYearMonthlyCaseloadSeasonalCoefficient = model.CurrentYearMonthlyCaseloadSeasonalCoefficient
      m_CalculatedCaseload = model.CalculatedCaseloadAmount
      ' A stored 0 loads as Nothing for the assignment and both thresholds, and CaseloadModel
      ' turns Nothing back into 0 on save.
      If model.CaseloadAmount > 0 Then
        m_AssignedCaseload = model.CaseloadAmount
      End If
      If model.OverThresholdPercent > 0 Then
        m_OverThresholdPercent = model.OverThresholdPercent
      End If
      If model.UnderThresholdPercent > 0 Then
        m_UnderThresholdPercent = model.UnderThresholdPercent
      End If
    End Sub


    ''' <summary>
    ''' More than a plain getter: each read copies the row's current publish flag, calculated and
    ''' assigned values and thresholds into the wrapped model, writing 0 for Nothing, and returns
    ''' that same model object.
    ''' </summary>
    Public ReadOnly Property CaseloadModel As Model.CaseloadLocalAgency
      Get
        ModelObject.IsPublished = Publish
        ModelObject.CalculatedCaseloadAmount = CalculatedCaseload
        ModelObject.CaseloadAmount = If(AssignedCaseload Is Nothing, 0, AssignedCaseload)
        ModelObject.OverThresholdPercent = If(OverThresholdPercent Is Nothing, 0, OverThresholdPercent)
        ModelObject.UnderThresholdPercent = If(UnderThresholdPercent Is Nothing, 0, UnderThresholdPercent)
        Return ModelObject
      End Get

    End Property
  End Class

  ''' <summary>
  ''' Clinic row that mirrors LocalAgencyAllocationItem, with AgencyID taken from ClinicID and the
  ''' display name built from the clinic.
  ''' </summary>
  Public Class ClinicAllocationItem
    Inherits AllocationItem

    Private Property ModelObject As Model.CaseloadClinic

    Public Sub New(ByVal clinicAllocation As Model.CaseloadClinic)
      ModelObject = clinicAllocation
      ID = clinicAllocation.ID
      AgencyID = clinicAllocation.ClinicID
      Name = clinicAllocation.Clinic.AlternateId & " - " & clinicAllocation.Clinic.ClinicName
      m_Publish = clinicAllocation.IsPublished

      PriorYearCaseload = clinicAllocation.PriorYearCaseload
      PriorYearParticipation = clinicAllocation.PriorYearParticipation
      CurrentYearCaseload = clinicAllocation.CaseloadAmount
      CurrentYearParticipation = If(clinicAllocation.CurrentYearMonthlyParticipation IsNot Nothing,
                                    CInt(clinicAllocation.CurrentYearMonthlyParticipation.DefaultIfEmpty().Average()),
                                    0)
      CurrentYearMonthlyParticipation = clinicAllocation.CurrentYearMonthlyParticipation
      CurrentYearMonthlyCaseloadSeasonalCoefficient = clinicAllocation.CurrentYearMonthlyCaseloadSeasonalCoefficient
      m_CalculatedCaseload = clinicAllocation.CalculatedCaseloadAmount
      If clinicAllocation.CaseloadAmount > 0 Then
        m_AssignedCaseload = clinicAllocation.CaseloadAmount
      End If
      If clinicAllocation.OverThresholdPercent > 0 Then
        m_OverThresholdPercent = clinicAllocation.OverThresholdPercent
      End If
      If clinicAllocation.UnderThresholdPercent > 0 Then
        m_UnderThresholdPercent = clinicAllocation.UnderThresholdPercent
      End If
    End Sub


    ''' <summary>
    ''' Same write-back as the local agency row: each read updates the wrapped clinic model and
    ''' returns it.
    ''' </summary>
    Public ReadOnly Property CaseloadModel As Model.CaseloadClinic
      Get
        ModelObject.IsPublished = Publish
        ModelObject.CalculatedCaseloadAmount = CalculatedCaseload
        ModelObject.CaseloadAmount = If(AssignedCaseload Is Nothing, 0, AssignedCaseload)
        ModelObject.OverThresholdPercent = If(OverThresholdPercent Is Nothing, 0, OverThresholdPercent)
        ModelObject.UnderThresholdPercent = If(UnderThresholdPercent Is Nothing, 0, UnderThresholdPercent)
        Return ModelObject
      End Get

    End Property

  End Class
#End Region

End Class
