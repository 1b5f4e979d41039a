' Backs a caseload and fund allocation page: for the agency and fiscal year chosen in a
' FundSelector, it loads one AllocationItem per local agency or clinic, lets the user assign
' caseload and funding, runs a caseload algorithm to fill calculated values, and saves either live
' records or a named trial allocation. Loading runs through UpdateAllocations, which picks a Load
' method by trial flag, agency type and the direct-to-clinic setting, and SaveValidatedAllocation
' makes the same choice when saving. Each AllocationItem wraps either a local agency caseload with
' its fund detail or a clinic caseload with its clinic fund detail, and raises AssignmentsChanged
' so the parent recomputes totals and marks the page dirty. These paths share IsTrial,
' m_TrialAllocationname, the cached fund ID and the current FundAllocation, whose detail rows the
' items edit in place and the save methods write back.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports Microsoft.Practices.Composite.Presentation.Events

Partial Public Class CaseloadFundAllocation
    Inherits ViewModelBase

#Region " Constructors and Destructors "

    ''' <summary>
    ''' The collections and the calculation list are created before UpdateAllocations runs, because
    ''' loading and the regional totals read AllocationItems and RegionalAreaAllocationItems. The
    ''' selector handler and the trial event subscription are wired before the first load, so later
    ''' selections reach this page.
    ''' </summary>
    Public Sub New()

        FormulaCache = New Dictionary(Of Integer, String)
        m_AllocationItems = New List(Of AllocationItem)
        m_RegionalAreaAllocationItems = New List(Of AllocationItem)
        ' Calculation names for the clinic assignment domain, custom ones included, keyed by
        ' calculation ID; the selected ID is also the key into FormulaCache.
        m_Calculations = Algorithm.GetNamesByAlgorithmDomainIDIncludeCustom(Model.Lookup.AlgorithmDomain.Domain.ClinicAssignment)
        ' Placeholder text shown until a calculation is chosen; the SelectedCalculationID setter
        ' replaces it with the real formula.
        m_SelectedCalculationFormula = "N/A"

        FundSelectorVM = New FundSelector(50074) With {.FundSelectionVisible = False}
        ' Every change of agency or fiscal year in the selector goes through FundSelectorChanged,
        ' which either reloads at once or first asks whether to discard unsaved edits.
        AddHandler FundSelectorVM.FundSelectorChanged, AddressOf FundSelectorChanged

        'Subscribe to trial allocation selection
        EventAggregatorService.EventService.GetEvent(Of SelectTrialAllocationButtonClicked).Subscribe(AddressOf OpenTrialAllocation, ThreadOption.UIThread)

        ' Initial load for whatever the selector already holds; UpdateAllocations hands its work
        ' to StartAsynchronousTasks and keeps IsPageLoading set until that work ends.
        UpdateAllocations()

    End Sub

    Public Overrides Sub Unload()
        ' Removes the subscription made in the constructor, so a later trial selection no longer
        ' reaches OpenTrialAllocation on this unloaded page.
        EventAggregatorService.EventService.GetEvent(Of SelectTrialAllocationButtonClicked).Unsubscribe(AddressOf OpenTrialAllocation)
        MyBase.Unload()
    End Sub

#End Region

#Region " Command Regions "

#Region " Execute and Can Execute Methods "

#Region " Save "

    ''' <summary>
    ''' Returns the command that saves the current allocation.
    ''' </summary>
    Public ReadOnly Property SaveCommand() As ICommand
        Get
            ' A new RelayCommand is built on each read; Save(False) is a live save, which clears
            ' any trial name before validating.
            Return New RelayCommand(Sub(o) Save(False), AddressOf CanExecuteSave)
        End Get
    End Property

    Private Function CanExecuteSave(ByVal o As Object) As Boolean
        ' Saving is offered only on an editable page with unsaved changes; Save itself also
        ' returns early when the page is clean.
        Return Not (PageIsReadOnly) And (PageIsDirty)
    End Function

#End Region 'Save

#Region " Save Trial"
    Public ReadOnly Property SaveTrialCommand() As ICommand
        Get
            ' Same gate as SaveCommand, but Save(True) asks for a trial name before anything is
            ' written.
            Return New RelayCommand(Sub(o) Save(True), AddressOf CanExecuteSaveTrial)
        End Get
    End Property

    Private Function CanExecuteSaveTrial(ByVal o As Object) As Boolean
        Return Not (PageIsReadOnly) And (PageIsDirty)
    End Function

#End Region 'Save

#Region " Retrieve Trial"

    Public ReadOnly Property RetrieveTrialCommand() As ICommand
        Get
            ' Always executable; it only opens the retrieval popup, and the chosen trial comes
            ' back through the SelectTrialAllocationButtonClicked event to OpenTrialAllocation.
            Return New RelayCommand(Sub(o) RetrieveTrialAllocation())
        End Get
    End Property

#End Region

#Region " Cancel "

    ''' <summary>
    ''' Returns the command that navigates back.
    ''' </summary>
    Public ReadOnly Property CancelCommand() As ICommand
        Get
            ' Publishes a navigate-back event with no payload; unsaved edits are not checked
            ' before leaving.
            Return New RelayCommand(Sub(o) Cancel())
        End Get
    End Property

#End Region

#Region " Calculations "

    Public ReadOnly Property NewCalculationCommand() As ICommand
        Get
            ' Opens the calculation manager for a new clinic assignment calculation; new and edit
            ' share the access check in CanExecuteCalculationChanges.
            Return New RelayCommand(Sub(o) NewCalculation(), AddressOf CanExecuteCalculationChanges)
        End Get
    End Property

    Public ReadOnly Property EditCalculationCommand() As ICommand
        Get
            Return New RelayCommand(Sub(o) EditCalculation(), AddressOf CanExecuteCalculationChanges)
        End Get
    End Property

    ''' <summary>
    ''' Both calculation commands depend only on SecurityManager.HasAccess for the given right ID;
    ''' the page's read-only state is not consulted.
    ''' </summary>
    Private Function CanExecuteCalculationChanges(ByVal o As Object) As Boolean
        Return SecurityManager.HasAccess(50015, True)
    End Function

    Public ReadOnly Property RunCalculationCommand() As ICommand
        Get
            ' Running needs only an editable page; RunCalculation itself does no per-item work
            ' when no calculation, fiscal year or agency is chosen.
            Return New RelayCommand(Sub(o) RunCalculation(), AddressOf CanExecuteRunCalculation)
        End Get
    End Property

    Private Function CanExecuteRunCalculation(ByVal o As Object) As Boolean
        Return Not PageIsReadOnly
    End Function

#End Region

#Region " Use All "

    Public ReadOnly Property UseAllCalculatedCaseloadCommand() As ICommand
        Get
            ' Copies every item's calculated caseload into its assigned caseload, offered only
            ' while the page is editable.
            Return New RelayCommand(Sub(o) UseAllCalculatedCaseloads(), AddressOf CanExecuteUseAllCalculatedCaseload)
        End Get
    End Property

    Private Function CanExecuteUseAllCalculatedCaseload(ByVal o As Object) As Boolean
        Return Not PageIsReadOnly
    End Function

    Public ReadOnly Property UseAllCalculatedFundCommand() As ICommand
        Get
            ' Copies every item's calculated funding into its assigned funding, offered only while
            ' the page is editable.
            Return New RelayCommand(Sub(o) UseAllCalculatedFunding(), AddressOf CanExecuteUseAllCalculatedFund)
        End Get
    End Property

    Private Function CanExecuteUseAllCalculatedFund(ByVal o As Object) As Boolean
        Return Not PageIsReadOnly
    End Function

#End Region

#End Region

    Private Sub RetrieveTrialAllocation()
        ' A fresh popup object is assigned on each request, so the bound view gets a property
        ' change and shows it open.
        RetrieveTrialAllocationPopup = New RetrieveTrialAllocation
        RetrieveTrialAllocationPopup.ShowPopup = True

    End Sub

#Region " Command Initiator Methods "

    ''' <summary>
    ''' Errors are cleared before Validate so messages from an earlier attempt do not linger. A live
    ''' save clears the trial name, so the save and reload paths treat the data as live rather than
    ''' as a named trial.
    ''' </summary>
    Private Sub Save(IsTrialAllocation As Boolean)

        If Not PageIsDirty Then Return
        ' IsTrial is read later by SaveValidatedAllocation and by the reload in UpdateAllocations,
        ' so it must be set before either runs.
        IsTrial = IsTrialAllocation
        If Not IsTrialAllocation Then
            m_TrialAllocationname = Nothing
        End If
        ClearAllValidationErrors()
        Validate()

        If Not IsValid Then
            ' Any error from Validate stops the save and shows the summary popup instead.
            ShowValidationErrorSummaryPopup = True
        Else
            ShowValidationErrorSummaryPopup = False
            If IsTrialAllocation Then
                ' The popup starts with the current trial name, Nothing for a live page or the
                ' name of an opened trial; its SaveClicked event continues in
                ' SaveNewTrialAllocation.
                NameEntryPopup = New NameEntry
                NameEntryPopup.Name = m_TrialAllocationname
                AddHandler NameEntryPopup.SaveClicked, AddressOf SaveNewTrialAllocation
                NameEntryPopup.ShowPopup = True
            Else
                SaveValidatedAllocation()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses the save path from agency type and the direct-to-clinic setting: a state agency
    ''' writes local agency or clinic rows and then its own state caseload, while a local agency
    ''' writes clinic rows only. Afterwards the page is marked clean and reloaded to show stored
    ''' values; IsTrial is still set then, so a trial save reloads the trial data.
    ''' </summary>
    Private Sub SaveValidatedAllocation(Optional isNewTrialAllocation As Boolean = False)
        m_IsNewTrialAllocation = isNewTrialAllocation
        If SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State Then
            If Not AssignDirectToClinic Then
                SaveLocalAgencyRecords(IsTrial)
            Else
                SaveClinicRecords(IsTrial)
            End If
            SaveStateAgencyCaseload(IsTrial)
        Else
            SaveClinicRecords(IsTrial)
        End If
        ' Cleared before the reload; UpdateAllocations clears it again after its own property sets
        ' have marked the page dirty.
        PageIsDirty = False
        UpdateAllocations()
    End Sub

    ''' <summary>
    ''' Trims the entered name, asks the finance data service whether it collides with an existing
    ''' trial for this state agency and the selected agency, and branches on the returned code: 1
    ''' leads to an overwrite confirmation, 2 to an error message, and any other value saves
    ''' directly.
    ''' </summary>
    Private Sub SaveNewTrialAllocation(ByVal Name As String)
        m_TrialAllocationname = Trim(Name)
        m_IsNewTrialAllocation = False
        Dim NewAllocation As Integer
        'save to the database, but check if the name is unique
        NewAllocation = DataServicesFactory.GetFinanceDataService().IsDuplicateCaseloadTrialAllocationName(AppUser.GetStateAgencyID(), Trim(Name), (SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State), SelectedAgencyID)
        Select Case NewAllocation
            Case 1
                ' The confirmation callback saves only when the user presses OK; Cancel leaves the
                ' page dirty and nothing is written.
                ShowMessageBox(String.Format(StringTable.CaseLoad.Allocation.Messages.DuplicateNameAllowed, Name), "Duplicate Name", MessageBoxButton.OkCancel, MessageBoxImage.Exclamation, AddressOf ConfirmTrialAllocationOverwrite, True)
            Case 2
                ' With this code nothing is saved and the callback does nothing, so the user has
                ' to choose another name.
                ShowMessageBox(String.Format(StringTable.CaseLoad.Allocation.Messages.DuplicateNameError, Name), "Duplicate Name", MessageBoxButton.OK, MessageBoxImage.Error, AddressOf ConfirmTrialAllocationError, True)
            Case Else
                SaveValidatedAllocation(True)
        End Select


    End Sub

    Private Sub ConfirmTrialAllocationError(args As MessageBoxButtonPressedEventArgs)

    End Sub

    Private Sub ConfirmTrialAllocationOverwrite(args As MessageBoxButtonPressedEventArgs)
        If args.Result = MessageBoxResult.Ok Then
            SaveValidatedAllocation()
        End If
    End Sub

    ''' <summary>
    ''' Navigates back.
    ''' </summary>
    Private Sub Cancel()
        EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub NewCalculation()
        ' ParticipantServicesNavigateEvent carries the view name together with a new
        ' CalculationManager for the clinic assignment domain.
        Dim payload = New NavMgrNavigationPayload
        payload.View = "CalculationManager"
        payload.ViewModel = New CalculationManager(Model.Lookup.AlgorithmDomain.Domain.ClinicAssignment)
        EventAggregatorService.EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish(payload)
    End Sub

    Private Sub EditCalculation()
        ' With no calculation chosen (ID 0 or below) there is nothing to edit, so no navigation
        ' happens.
        If SelectedCalculationID <= 0 Then Return
        Dim payload = New NavMgrNavigationPayload
        payload.View = "CalculationManager"
        payload.ViewModel = New CalculationManager(Model.Lookup.AlgorithmDomain.Domain.ClinicAssignment, SelectedCalculationID)
        EventAggregatorService.EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish(payload)

    End Sub

    ''' <summary>
    ''' Fills CalculatedCaseload for every item from the selected CaseloadAlgorithm. For a state
    ''' agency allocating to local agencies, the item ID goes in the second argument and the
    ''' algorithm must have no clinic placeholders; otherwise the item ID goes in the third argument
    ''' and it must have no agency placeholders. When that check fails a message is shown and the
    ''' item keeps its old value.
    ''' </summary>
    Private Sub RunCalculation()
        IsPageLoading = True

        StartAsynchronousTasks(New Action() _
                               {
                                   Sub()
                                       ' The integer ID is used as a condition, so any nonzero ID
                                       ' passes; fiscal year and agency must also both be selected
                                       ' before the algorithm is built.
                                       If SelectedCalculationID Then
                                           If SelectedFiscalYearID > 0 AndAlso SelectedAgencyID > 0 Then
                                               Dim alg = New CaseloadAlgorithm(SelectedCalculationID)
                                               For Each a As AllocationItem In AllocationItems
                                                   Try
                                                       ' The placeholder count is checked inside the loop,
                                                       ' so a failing check shows its message once per
                                                       ' item.
                                                       If SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State And Not AssignDirectToClinic Then
                                                           If alg.CountOfClinicPlaceholders > 0 Then
                                                               Me.ShowMessageBox(StringTable.CaseLoad.Allocation.Errors.InvalidAgencyPlaceholder, "Invalid Placeholders", MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, True)
                                                           Else
                                                               ' Convert.ToInt32 turns the algorithm result into a
                                                               ' whole caseload stored on the item's caseload
                                                               ' record.
                                                               a.CalculatedCaseload = Convert.ToInt32(alg.Execute(SelectedFiscalYearID, a.AgencyID, Nothing))
                                                           End If
                                                       Else
                                                           If alg.CountOfAgencyPlaceholders > 0 Then
                                                               Me.ShowMessageBox(StringTable.CaseLoad.Allocation.Errors.InvalidClinicPlaceholder, "Invalid Placeholders", MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, True)
                                                           Else
                                                               a.CalculatedCaseload = Convert.ToInt32(alg.Execute(SelectedFiscalYearID, Nothing, a.AgencyID))
                                                           End If
                                                       End If
                                                   Catch ex As DivideByZeroException
                                                       ' A division by zero inside the formula is reported
                                                       ' with the item's name and clears that item's
                                                       ' calculated caseload; the loop then moves on to the
                                                       ' next item.
                                                       Me.ShowMessageBox(String.Format(StringTable.CaseLoad.Allocation.Errors.DivideByZero, a.Name), "Attempted to Divide by Zero", MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)
                                                       a.CalculatedCaseload = Nothing
                                                   End Try
                                               Next a
                                           End If
                                       End If

                                       ' Regional summary rows are rebuilt from the new values,
                                       ' and the page is marked dirty even if nothing was
                                       ' calculated, which makes Save available.
                                       CalculateRegionalAreaTotals()

                                       IsPageLoading = False
                                       PageIsDirty = True
                                   End Sub
                               })

    End Sub

    ''' <summary>
    ''' Each copy goes through the AssignedCaseload setter, which raises the item's
    ''' AssignmentsChanged; the call afterwards still refreshes totals and the dirty flag when no
    ''' item had a calculated value to copy.
    ''' </summary>
    Private Sub UseAllCalculatedCaseloads()

        For Each a As AllocationItem In AllocationItems
            a.CopyCalculatedCaseload()
        Next a
        AssignmentsChanged()
        CalculateRegionalAreaTotals()

    End Sub

    ''' <summary>
    ''' Same pattern for funding; items whose calculated funding is 0 keep their assigned funding,
    ''' because CalculatedFunding reports Nothing for them and the copy is skipped.
    ''' </summary>
    Private Sub UseAllCalculatedFunding()

        For Each a As AllocationItem In AllocationItems
            a.CopyCalculatedFunding()
        Next a
        AssignmentsChanged()
        CalculateRegionalAreaTotals()

    End Sub

    ''' <summary>
    ''' On a clean page the cached fund ID and trial name are dropped and data reloads at once for
    ''' the new selection. With unsaved edits the user is asked first; only Yes reloads and clears
    ''' the dirty flag, while No keeps the edited values on screen.
    ''' </summary>
    Private Sub FundSelectorChanged()
        If Not PageIsDirty Then
            ' Resetting m_NsaFundID makes NsaFundID look the fund up again for the newly selected
            ' fiscal year.
            m_NsaFundID = Nothing
            m_TrialAllocationname = Nothing
            UpdateAllocations()
            CalculateRegionalAreaTotals()

        Else
            ShowMessageBox(StringTable.CaseLoad.Allocation.Messages.FundSelectorChanging, "Discard Changes?", MessageBoxButton.YesNo, MessageBoxImage.Question,
                           Sub(e As MessageBoxButtonPressedEventArgs)
                               If e.Result = MessageBoxResult.Yes Then
                                   m_NsaFundID = Nothing
                                   UpdateAllocations()
                                   CalculateRegionalAreaTotals()
                                   PageIsDirty = False
                               End If
                           End Sub, False)
        End If
    End Sub

    ''' <summary>
    ''' Handler for every item's AssignmentsChanged: totals come from current item values, regional
    ''' rows are rebuilt and the page is flagged as having unsaved changes.
    ''' </summary>
    Private Sub AssignmentsChanged()
        UpdateAllocatedTotals()
        CalculateRegionalAreaTotals()
        PageIsDirty = True
    End Sub

#End Region 'Command Initiator Methods

#End Region 'Commands

#Region " Methods "


    ''' <summary>
    ''' Derives one funding amount per case from the loaded assignments. Each item with a positive
    ''' assigned caseload and a funding value gives funding divided by caseload; if all such ratios
    ''' match, that ratio becomes FundAmountPerCase. Example: 100 cases with 5000 and 200 cases with
    ''' 10000 both give 50, so FundAmountPerCase is 50; a third item with 50 cases and 3000 gives
    ''' 60, the loop stops and FundAmountPerCase keeps its earlier value. If no item qualifies, the
    ''' starting -1 is stored.
    ''' </summary>
    Private Sub DetermineIfThereIsAConsistentFundAmountPerCase()
        Dim amountPerCase As Decimal = -1
        Dim allEqual As Boolean = True
        For Each allocation As AllocationItem In AllocationItems
            If allocation.AssignedCaseload.HasValue AndAlso allocation.AssignedCaseload > 0 AndAlso allocation.AssignedFunding.HasValue Then
                If amountPerCase = -1 Then
                    amountPerCase = allocation.AssignedFunding.Value / allocation.AssignedCaseload.Value
                ElseIf amountPerCase <> allocation.AssignedFunding.Value / allocation.AssignedCaseload.Value Then
                    allEqual = False
                    Exit For
                End If
            End If
        Next
        If allEqual Then
            FundAmountPerCase = amountPerCase
        End If
    End Sub

    ''' <summary>
    ''' Runs when a comment is added, edited or deleted; if the comments view model reports unsaved
    ''' changes, this page is marked dirty so Save becomes enabled.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        If m_ThreadedCommentsVM IsNot Nothing Then
            If Me.m_ThreadedCommentsVM.PageIsDirty Then
                Me.PageIsDirty = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads everything for the agency and fiscal year in the selector along four paths: trial or
    ''' live data, each for a state or a local agency. Each path sets FundTotal and CaseloadAmount
    ''' and fills the item list with the matching Load method. The closing flags run in a fixed
    ''' order: setting CaseloadAmount marks the page dirty, so PageIsDirty is cleared afterwards,
    ''' and IsTrial is reset so the next reload reads live data unless a trial is opened again.
    ''' </summary>
    Private Sub UpdateAllocations()
        IsPageLoading = True

        StartAsynchronousTasks(
        {
            Sub()
                ' Both an agency and a fiscal year must be chosen; otherwise the item list stays
                ' as it was and only the totals and flags below are refreshed.
                If FundSelectorVM.SelectedAgency IsNot Nothing And FundSelectorVM.SelectedFiscalYear IsNot Nothing Then
                    ShowValidationErrorSummaryPopup = False
                    ClearAllValidationErrors()
                    If IsTrial Then
                        If FundSelectorVM.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.State Then
                            ' The trial state record supplies the caseload assignment, the state
                            ' allocation amount and the fund ID, read below as Item1, Item2 and
                            ' Item3.
                            Dim amounts As Tuple(Of Integer, Nullable(Of Decimal), Nullable(Of Integer))
                            amounts = CaseloadTrialStateAgency.GetCaseloadAssignmentValue(Me.SelectedAgencyID, Me.SelectedFiscalYearID, m_TrialAllocationname)
                            'Get the state agency caseload assignment amount
                            CaseloadAmount = amounts.Item1
                            FundTotal = Convert.ToInt32(GrantAllocation.GetFundAmountByFiscalYear(SelectedAgencyID, NsaFundID, SelectedFiscalYear.ID))
                            If Not AssignDirectToClinic Then
                                LoadLocalAgencyRecords(SelectedAgencyID, SelectedFiscalYear.ID)
                                ' The state allocation and fund ID are written after the Load
                                ' call, because the Load methods replace FundAllocation with a new
                                ' object and earlier values would be lost.
                                StateFundAllocation = amounts.Item2.GetValueOrDefault()
                                FundAllocation.FundID = amounts.Item3.GetValueOrDefault
                            Else
                                LoadAllClinicRecords(SelectedAgencyID, SelectedFiscalYear.ID)
                                StateFundAllocation = amounts.Item2.GetValueOrDefault()
                                FundAllocation.FundID = amounts.Item3.GetValueOrDefault

                            End If
                            ' The trial Load methods build FundAllocation with FundID 0, so a
                            ' trial with no stored fund ID falls back to NsaFundID.
                            If FundAllocation.FundID = 0 Then
                                FundAllocation.FundID = NsaFundID
                            End If
                        Else
                            'get the fund total
                            FundTotal = Convert.ToInt32(FundAllocationDetail.GetLatestFundAllocation(SelectedAgencyID, NsaFundID, SelectedFiscalYear.ID))
                            'get the clinic caseload assignment amount
                            CaseloadAmount = CaseloadLocalAgency.GetCaseloadAssignment(SelectedAgencyID, SelectedFiscalYear.ID)
                            'get the clinic records 
                            LoadClinicRecords(SelectedAgencyID, SelectedFiscalYear.ID)
                            ' LoadClinicRecords also starts a trial FundAllocation with FundID 0,
                            ' so the same fallback applies to a local agency trial.
                            If FundAllocation.FundID = 0 Then
                                FundAllocation.FundID = NsaFundID
                            End If

                        End If
                    Else


                        ' Live data: a state agency takes its total from the grant allocation and
                        ' its caseload from the state record, while a local agency takes its total
                        ' from the latest fund allocation and its unpublished caseload assignment.
                        If FundSelectorVM.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.State Then

                            'Get the state fund total
                            FundTotal = Convert.ToInt32(GrantAllocation.GetFundAmountByFiscalYear(SelectedAgencyID, NsaFundID, SelectedFiscalYear.ID))
                            'Get the state agency caseload assignment amount
                            CaseloadAmount = CaseloadStateAgency.GetCaseloadAssignmentValue(SelectedAgencyID, SelectedFiscalYearID)
                            If Not AssignDirectToClinic Then
                                LoadLocalAgencyRecords(SelectedAgencyID, SelectedFiscalYear.ID)
                            Else
                                LoadAllClinicRecords(SelectedAgencyID, SelectedFiscalYear.ID)
                            End If
                        Else
                            'get the fund total
                            FundTotal = Convert.ToInt32(FundAllocationDetail.GetLatestFundAllocation(SelectedAgencyID, NsaFundID, SelectedFiscalYear.ID))
                            'get the clinic caseload assignment amount
                            CaseloadAmount = CaseloadLocalAgency.GetUnpublishedCaseloadAssignment(SelectedAgencyID, SelectedFiscalYear.ID)
                            'get the clinic records 
                            LoadClinicRecords(SelectedAgencyID, SelectedFiscalYear.ID)

                        End If
                    End If
                End If
                ' Reset on every reload, so the amount UpdateAllocatedTotals adds for a local
                ' agency with direct clinic assignment starts at zero.
                ClinicAssignedCaseload = 0

                ' The per-case amount is derived first, so the UpdateCalculatedFunding inside
                ' UpdateAllocatedTotals works with the new value.
                DetermineIfThereIsAConsistentFundAmountPerCase()

                UpdateAllocatedTotals()

                ' Update the Allocation Agency's Display Name.
                RaisePropertyChanged("AgencyTypeHeader")
                ' Both headers depend on the agency type, which can change with the selection, so
                ' the view is told to read them again.
                RaisePropertyChanged("IsStateCaseloadEditable")

                IsPageLoading = False
                ' Cleared last, after CaseloadAmount and other setters have marked the page dirty
                ' during loading.
                PageIsDirty = False
                IsTrial = False
                ClearAllValidationErrors()
                ShowValidationErrorSummaryPopup = False
            End Sub
       })
    End Sub

    ''' <summary>
    ''' Sums assigned caseload and funding over items that hold a value; DefaultIfEmpty makes an
    ''' empty list total 0. Example: assigned caseloads 120, Nothing and 80 give CaseloadAllocated
    ''' 200. The decimal funding sum passes through Convert.ToInt32, which rounds to the nearest
    ''' whole number with halves going to the even one, so 12.5 becomes 12.
    ''' </summary>
    Private Sub UpdateAllocatedTotals()
        CaseloadAllocated = AllocationItems.Where(Function(o) o.AssignedCaseload.HasValue).Select(Function(o) o.AssignedCaseload.Value).DefaultIfEmpty().Sum()
        FundAllocated = Convert.ToInt32(AllocationItems.Where(Function(o) o.AssignedFunding.HasValue).Select(Function(o) o.AssignedFunding.Value).DefaultIfEmpty().Sum())
        If SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.Local And AssignDirectToClinic Then
            CaseloadAllocated += ClinicAssignedCaseload
        End If
        UpdateCalculatedFunding()
    End Sub

    ''' <summary>
    ''' Sets CalculatedFunding to assigned caseload times FundAmountPerCase for both the grid rows
    ''' and the regional summary rows; rows without an assigned caseload, or a page without a
    ''' per-case amount, keep their value. Example: 120 cases at 50 per case give 6000. Validation
    ''' errors and their popup are cleared after every recomputation.
    ''' </summary>
    Private Sub UpdateCalculatedFunding()
        'Update calculated fund
        For Each allocation As AllocationItem In AllocationItems
            If FundAmountPerCase.HasValue And allocation.AssignedCaseload.HasValue Then
                allocation.CalculatedFunding = allocation.AssignedCaseload * FundAmountPerCase
            End If
        Next
        For Each allocation As AllocationItem In RegionalAreaAllocationItems
            If FundAmountPerCase.HasValue And allocation.AssignedCaseload.HasValue Then
                allocation.CalculatedFunding = allocation.AssignedCaseload * FundAmountPerCase
            End If
        Next
        ClearAllValidationErrors()
        ShowValidationErrorSummaryPopup = False

    End Sub

    ''' <summary>
    ''' Builds one AllocationItem per local agency of the state agency, ordered by AlternateId,
    ''' pairing its caseload record with its fund detail row; each agency needs exactly one of each,
    ''' otherwise Single throws. In trial mode the fund rows come from the named trial and are
    ''' wrapped in a new FundAllocation with FundID 0 and state allocation 0, which
    ''' UpdateAllocations fills in afterwards; live mode uses the latest stored allocation for the
    ''' fund and year.
    ''' </summary>
    Private Sub LoadLocalAgencyRecords(stateAgencyID As Integer, fiscalYearID As Integer)
        Dim caseloads As List(Of CaseloadLocalAgency) = CaseloadLocalAgency.GetByStateAgencyIDWithPriorYearData(stateAgencyID, fiscalYearID, m_TrialAllocationname)

        ' Date each item uses to find its regional area: the fiscal year start when a year is
        ' selected, today otherwise.
        Dim d As Date = TormevoDate.Today
        If SelectedFiscalYear IsNot Nothing Then d = SelectedFiscalYear.StartDate

        Dim items As New List(Of AllocationItem)

        If IsTrial Then
            Dim temptrial As List(Of CaseloadTrialLocalAgency) = DataServicesFactory.GetFinanceDataService().GetCaseloadTrialLocalAgency(fiscalYearID, m_TrialAllocationname)
            ' Version is taken from the first trial row, so the trial must have at least one row
            ' for this fiscal year and name.
            FundAllocation = New FundAllocation With {
                .FundID = 0,
                .FiscalYearID = fiscalYearID,
                .Version = temptrial(0).Version,
                .StateAllocation = 0}
            Dim TrialAllocation As New List(Of FundAllocationDetail)
            For Each trial As CaseloadTrialLocalAgency In temptrial
                Dim tempTrialDetail = New FundAllocationDetail() With {
                    .FundAllocationID = 0,
                    .AllocationAmount = trial.AllocationAmount.GetValueOrDefault,
                    .CalculatedAllocationAmount = trial.CalculatedAllocationAmount.GetValueOrDefault,
                    .LocalAgencyID = trial.LocalAgencyID
                }
                TrialAllocation.Add(tempTrialDetail)
            Next
            FundAllocation.FundAllocationDetails = TrialAllocation
        Else
            FundAllocation = FundAllocation.GetLastestAllocationAllAgencies(NsaFundID, fiscalYearID)
        End If

        For Each localAgencyID As Integer In LocalAgency.GetAllLocalAgencies().
                                                              Where(Function(o) o.StateAgencyID = stateAgencyID).
                                                              OrderBy(Function(o) o.AlternateId).
                                                              Select(Function(o) o.ID)
            Dim item = New AllocationItem(caseloads.Where(Function(o) o.LocalAgencyID = localAgencyID).Single(),
                                          FundAllocation.FundAllocationDetails.Where(Function(o) o.LocalAgencyID = localAgencyID).Single(), d)
            ' Each item reports its own assignment edits back to this page through
            ' AssignmentsChanged.
            AddHandler item.AssignmentsChanged, AddressOf AssignmentsChanged
            items.Add(item)
        Next
        ' The list is replaced as a whole, so the view gets one change notification for
        ' AllocationItems.
        AllocationItems = items

        ' Regional summary rows are rebuilt here from the newly loaded items.
        CalculateRegionalAreaTotals()

    End Sub

    ''' <summary>
    ''' Clinic loader for a single local agency: one item per clinic of that agency, by AlternateId,
    ''' each with exactly one caseload record and one clinic fund row. In trial mode the state
    ''' allocation is carried over from the latest live allocation, while the state-level loaders
    ''' start a trial at 0. This loader does not rebuild regional totals itself.
    ''' </summary>
    Private Sub LoadClinicRecords(localAgencyID As Integer, fiscalYearID As Integer)
        Dim caseloads As List(Of CaseloadClinic) = CaseloadClinic.GetByLocalAgencyIDWithPriorYearData(localAgencyID, fiscalYearID, m_TrialAllocationname)
        Dim d As Date = TormevoDate.Today
        If SelectedFiscalYear IsNot Nothing Then d = SelectedFiscalYear.StartDate
        Dim items As New List(Of AllocationItem)

        If IsTrial Then
            Dim TempTrial As List(Of CaseloadTrialClinic) = DataServicesFactory.GetFinanceDataService().GetCaseloadTrialClinic(fiscalYearID, m_TrialAllocationname)
            ' Read only to copy the live state allocation into the trial FundAllocation built
            ' below.
            Dim tempAllocation As FundAllocation = FundAllocation.GetLatestAllocationAllClinics(localAgencyID, NsaFundID, fiscalYearID)

            FundAllocation = New FundAllocation With {
                .FundID = 0,
                .FiscalYearID = fiscalYearID,
                .Version = TempTrial(0).Version,
                .StateAllocation = tempAllocation.StateAllocation}
            Dim trialFundDetails = New List(Of FundAllocationDetailClinic)
            For Each trial As CaseloadTrialClinic In TempTrial
                Dim tempTrialDetail = New FundAllocationDetailClinic() With {
                    .FundAllocationID = 0,
                    .AllocationAmount = trial.AllocationAmount.GetValueOrDefault,
                    .CalculatedAllocationAmount = trial.CalculatedAllocationAmount.GetValueOrDefault,
                    .ClinicID = trial.ClinicID
                }
                trialFundDetails.Add(tempTrialDetail)
            Next
            FundAllocation.FundAllocationDetailClinics = trialFundDetails

        Else
            FundAllocation = FundAllocation.GetLatestAllocationAllClinics(localAgencyID, NsaFundID, fiscalYearID)
        End If
        For Each clinicID As Integer In Model.Clinic.GetAllClinics(False).
                                        Where(Function(o) o.LocalAgencyID = localAgencyID).
                                        OrderBy(Function(o) o.AlternateId).
                                        Select(Function(o) o.ID)
            Dim item = New AllocationItem(caseloads.Where(Function(o) o.ClinicID = clinicID).Single(),
                                          FundAllocation.FundAllocationDetailClinics.Where(Function(o) o.ClinicID = clinicID).Single(), d)
            AddHandler item.AssignmentsChanged, AddressOf AssignmentsChanged
            items.Add(item)
        Next
        AllocationItems = items

    End Sub

    ''' <summary>
    ''' Loads every clinic whose local agency belongs to the state agency, the path used when a
    ''' state agency assigns directly to clinics. Trial handling matches the other loaders; live
    ''' mode uses the clinic-level allocation lookup for the fund and year.
    ''' </summary>
    Private Sub LoadAllClinicRecords(stateAgencyID As Integer, fiscalYearID As Integer)
        Dim caseloads As List(Of CaseloadClinic) = CaseloadClinic.GetByStateAgencyIDWithPriorYearData(stateAgencyID, fiscalYearID, m_TrialAllocationname)
        Dim d As Date = TormevoDate.Today
        If SelectedFiscalYear IsNot Nothing Then d = SelectedFiscalYear.StartDate
        Dim items As New List(Of AllocationItem)

        If IsTrial Then
            Dim TempTrial As List(Of CaseloadTrialClinic) = DataServicesFactory.GetFinanceDataService().GetCaseloadTrialClinic(fiscalYearID, m_TrialAllocationname)
            FundAllocation = New FundAllocation With {
                .FundID = 0,
                .FiscalYearID = fiscalYearID,
                .Version = TempTrial(0).Version,
                .StateAllocation = 0}
            Dim TrialFundDetailClinic As New List(Of FundAllocationDetailClinic)
            For Each trial As CaseloadTrialClinic In TempTrial
                Dim tempTrialDetail = New FundAllocationDetailClinic() With {
                    .FundAllocationID = 0,
                    .AllocationAmount = trial.AllocationAmount.GetValueOrDefault,
                    .CalculatedAllocationAmount = trial.CalculatedAllocationAmount.GetValueOrDefault,
                    .ClinicID = trial.ClinicID
                }
                TrialFundDetailClinic.Add(tempTrialDetail)

            Next
            FundAllocation.FundAllocationDetailClinics = TrialFundDetailClinic

        Else
            FundAllocation = FundAllocation.GetLatestAllocationAllClinics(NsaFundID, fiscalYearID)
        End If

        ' IDs of this state agency's local agencies; a clinic is kept when its local agency is
        ' among them.
        Dim localAgencyIDs = LocalAgency.GetAllLocalAgencies().Where(Function(s) s.StateAgencyID = stateAgencyID).Select(Function(p) p.ID)

        For Each clinicID As Integer In Model.Clinic.GetAllClinics(False).
                                        Where(Function(o) localAgencyIDs.Contains(o.LocalAgencyID)).
                                        OrderBy(Function(o) o.AlternateId).
                                        Select(Function(o) o.ID)
            Dim item = New AllocationItem(caseloads.Where(Function(o) o.ClinicID = clinicID).Single(),
                                          FundAllocation.FundAllocationDetailClinics.Where(Function(o) o.ClinicID = clinicID).Single(), d)
            AddHandler item.AssignmentsChanged, AddressOf AssignmentsChanged
            items.Add(item)
        Next
        AllocationItems = items
        CalculateRegionalAreaTotals()

    End Sub

    ''' <summary>
    ''' When regional areas are enabled, builds one summary AllocationItem for each regional area
    ''' returned for the selected agency at the fiscal year start, summing assigned, calculated and
    ''' current caseload and funding of that area's items. With direct clinic assignment an item
    ''' belongs to an area when its clinic is listed there; otherwise when its local agency owns a
    ''' listed clinic. When regional areas are off, RegionalAreaAllocationItems keeps its last
    ''' contents.
    ''' </summary>
    Private Sub CalculateRegionalAreaTotals()

        If IsUseRegionalArea Then
            Dim RegionalAreaAllocation As New List(Of AllocationItem)
            Dim clinicCaseloadTotal As Nullable(Of Integer)
            Dim clinicFundingTotal As Nullable(Of Decimal)
            Dim calculatedCaseloadTotal As Nullable(Of Integer)
            Dim calculatedFundingTotal As Nullable(Of Decimal)
            Dim currentCaseloadTotal As Integer
            Dim currentFundingTotal As Decimal

            ' The old list is emptied and then replaced by a new one at the end, so the view is
            ' notified through the setter.
            RegionalAreaAllocationItems.Clear()

            Dim d As Date = TormevoDate.Today
            If SelectedFiscalYear IsNot Nothing Then d = SelectedFiscalYear.StartDate

            Dim currentRegionalAreas As List(Of RegionalAreaTransport) = RegionalArea.GetRegionalAreaAssociations(Me.SelectedAgencyID, d)

            For Each RegionalAreaItem As RegionalAreaTransport In currentRegionalAreas
                If AssignDirectToClinic Then
                    ' Sum over nullable values skips Nothing entries, and an area with no matching
                    ' items totals 0.
                    clinicCaseloadTotal = AllocationItems.Where(Function(Allocation) RegionalAreaItem.ClinicIDs.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.AssignedCaseload).DefaultIfEmpty.Sum
                    clinicFundingTotal = AllocationItems.Where(Function(Allocation) RegionalAreaItem.ClinicIDs.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.AssignedFunding).DefaultIfEmpty.Sum
                    calculatedCaseloadTotal = AllocationItems.Where(Function(Allocation) RegionalAreaItem.ClinicIDs.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.CalculatedCaseload).DefaultIfEmpty.Sum
                    calculatedFundingTotal = AllocationItems.Where(Function(Allocation) RegionalAreaItem.ClinicIDs.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.CalculatedFunding).DefaultIfEmpty.Sum
                    currentCaseloadTotal = AllocationItems.Where(Function(Allocation) RegionalAreaItem.ClinicIDs.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.CurrentCaseload).DefaultIfEmpty.Sum
                    currentFundingTotal = AllocationItems.Where(Function(Allocation) RegionalAreaItem.ClinicIDs.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.CurrentFunding).DefaultIfEmpty.Sum

                Else
                    'This could be a problem if clinics change local agencies
                    'Build list of Local Agency associated with current clinics.
                    Dim localAgencyList = Model.Clinic.GetClinicsFromCache().
                                           Where(Function(_C) RegionalAreaItem.ClinicIDs.Contains(_C.ID)).
                                           Select(Function(_C) _C.LocalAgencyID).ToList()
                    ' Get sum of items based on Local Agency IDs.
                    clinicCaseloadTotal = AllocationItems.Where(Function(Allocation) localAgencyList.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.AssignedCaseload).DefaultIfEmpty.Sum
                    clinicFundingTotal = AllocationItems.Where(Function(Allocation) localAgencyList.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.AssignedFunding).DefaultIfEmpty.Sum
                    calculatedCaseloadTotal = AllocationItems.Where(Function(Allocation) localAgencyList.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.CalculatedCaseload).DefaultIfEmpty.Sum
                    calculatedFundingTotal = AllocationItems.Where(Function(Allocation) localAgencyList.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.CalculatedFunding).DefaultIfEmpty.Sum
                    currentCaseloadTotal = AllocationItems.Where(Function(Allocation) localAgencyList.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.CurrentCaseload).DefaultIfEmpty.Sum
                    currentFundingTotal = AllocationItems.Where(Function(Allocation) localAgencyList.Contains(Allocation.AgencyID)).Select(Function(Allocation) Allocation.CurrentFunding).DefaultIfEmpty.Sum
                End If
                ' The totals are placed in a new CaseloadClinic and FundAllocationDetailClinic so
                ' the summary row can be an AllocationItem like the grid rows; missing totals
                ' become 0.
                Dim item = New CaseloadClinic()
                item.CaseloadAmount = IIf(clinicCaseloadTotal.HasValue, clinicCaseloadTotal.Value, 0)
                item.CalculatedCaseloadAmount = CInt(IIf(calculatedCaseloadTotal.HasValue, calculatedCaseloadTotal.Value, 0))
                Dim Fund = New FundAllocationDetailClinic()
                Fund.AllocationAmount = IIf(clinicFundingTotal.HasValue, clinicFundingTotal.Value, 0)
                Fund.CalculatedAllocationAmount = IIf(calculatedFundingTotal.HasValue, calculatedFundingTotal.Value, 0)
                Dim totatItem As AllocationItem = New AllocationItem(item, Fund, d)
                ' The constructor filled the current values from the wrapped record, so they are
                ' overwritten with the summed current totals.
                totatItem.CurrentCaseload = currentCaseloadTotal
                totatItem.CurrentFunding = currentFundingTotal
                ' With a non-empty name set here, the getter does no regional area lookup for this
                ' row, whose clinic ID is 0.
                totatItem.RegionalAreaName = RegionalAreaItem.DisplayName
                RegionalAreaAllocation.Add(totatItem)
            Next
            RegionalAreaAllocationItems = RegionalAreaAllocation
        End If

    End Sub

    ''' <summary>
    ''' Writes a state agency's local agency allocation. A live save builds one CaseloadLocalAgency
    ''' per item, copies each item's funding into its matching FundAllocationDetail, then saves the
    ''' caseload list and the allocation. A trial save writes CaseloadTrialLocalAgency rows carrying
    ''' caseload, funding and the trial name, and leaves the live FundAllocation unwritten. An empty
    ''' item list writes nothing and posts the NoneSaved message.
    ''' </summary>
    Private Sub SaveLocalAgencyRecords(IsTrialAllocation As Boolean)
        'Save and Save Trial sub
        Dim caseloads As List(Of CaseloadLocalAgency)

        If AllocationItems.Count > 0 Then
            If Not IsTrialAllocation Then
                caseloads = New List(Of CaseloadLocalAgency)(AllocationItems.Count)
                For Each item As AllocationItem In AllocationItems
                    Dim tempAllocationItem As AllocationItem = item
                    ' An item with no assigned caseload is stored with CaseloadAmount 0, which
                    ' AssignedCaseload reports back as Nothing on the next load.
                    caseloads.Add(New CaseloadLocalAgency() With {
                                  .ID = tempAllocationItem.CaseloadID,
                                  .Version = tempAllocationItem.CaseloadVersion,
                                  .CaseloadAmount = If(tempAllocationItem.AssignedCaseload.HasValue, tempAllocationItem.AssignedCaseload.Value, 0),
                                  .CalculatedCaseloadAmount = tempAllocationItem.CalculatedCaseload,
                                  .IsPublished = Me.IsPublished,
                                  .FiscalYearID = Me.SelectedFiscalYearID,
                                  .LocalAgencyID = tempAllocationItem.AgencyID})
                    ' Single requires exactly one detail row per local agency in the current
                    ' FundAllocation.
                    Dim funding As FundAllocationDetail = FundAllocation.FundAllocationDetails.Where(Function(o) o.LocalAgencyID = tempAllocationItem.AgencyID).Single()
                    funding.AllocationAmount = tempAllocationItem.AssignedFunding.GetValueOrDefault()
                    funding.CalculatedAllocationAmount = tempAllocationItem.CalculatedFunding.GetValueOrDefault()

                Next
                CaseloadLocalAgency.SaveList(caseloads)
                FundAllocation.AddOrUpdate()
            Else
                Dim TrialCaseLoad As List(Of CaseloadTrialLocalAgency) = New List(Of CaseloadTrialLocalAgency)(AllocationItems.Count)
                For Each item As AllocationItem In AllocationItems
                    Dim tempAllocationItem As AllocationItem = item
                    TrialCaseLoad.Add(New CaseloadTrialLocalAgency() With {
                                  .ID = tempAllocationItem.CaseloadID,
                                  .Version = tempAllocationItem.CaseloadVersion,
                                  .CaseloadAmount = If(tempAllocationItem.AssignedCaseload.HasValue, tempAllocationItem.AssignedCaseload.Value, 0),
                                  .CalculatedCaseloadAmount = tempAllocationItem.CalculatedCaseload,
                                  .IsPublished = Me.IsPublished,
                                  .FiscalYearID = Me.SelectedFiscalYearID,
                                  .LocalAgencyID = tempAllocationItem.AgencyID,
                                  .AllocationAmount = tempAllocationItem.AssignedFunding.GetValueOrDefault(),
                                  .CalculatedAllocationAmount = item.CalculatedFunding.GetValueOrDefault(),
                                  .TrialAllocationName = m_TrialAllocationname
                                  })

                Next
                CaseloadTrialLocalAgency.SaveList(TrialCaseLoad)
            End If
            PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.SavedSuccess)
        Else
            PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.NoneSaved)
        End If

    End Sub

    ''' <summary>
    ''' Writes clinic items for a local agency or for a state agency assigning directly to clinics.
    ''' A live save builds CaseloadClinic rows, copies funding into the clinic fund rows and saves
    ''' both; with direct clinic assignment the caseloads go through SaveListAndLocalAgencyCaseload
    ''' instead of SaveList. A trial save writes CaseloadTrialClinic rows carrying caseload, funding
    ''' and the trial name. Here the empty check comes after the list is built.
    ''' </summary>
    Private Sub SaveClinicRecords(IsTrialAllocation As Boolean)
        'Save and Save Trial sub
        Dim caseloads As List(Of CaseloadClinic)

        If Not IsTrialAllocation Then
            caseloads = New List(Of CaseloadClinic)(AllocationItems.Count)
            For Each item As AllocationItem In AllocationItems
                Dim tempAllocationItem As AllocationItem = item
                caseloads.Add(New CaseloadClinic() With {
                              .ID = tempAllocationItem.CaseloadID,
                              .Version = tempAllocationItem.CaseloadVersion,
                              .CaseloadAmount = If(tempAllocationItem.AssignedCaseload.HasValue, tempAllocationItem.AssignedCaseload.Value, 0),
                              .CalculatedCaseloadAmount = tempAllocationItem.CalculatedCaseload,
                              .IsPublished = Me.IsPublished,
                              .FiscalYearID = Me.SelectedFiscalYearID,
                              .ClinicID = tempAllocationItem.AgencyID})
                Dim funding As FundAllocationDetailClinic = FundAllocation.FundAllocationDetailClinics.Where(Function(o) o.ClinicID = tempAllocationItem.AgencyID).Single()
                funding.AllocationAmount = tempAllocationItem.AssignedFunding.GetValueOrDefault()
                funding.CalculatedAllocationAmount = tempAllocationItem.CalculatedFunding.GetValueOrDefault()

            Next

            ' With no items nothing is written, FundAllocation included, and NoneSaved is posted.
            If caseloads.Count > 0 Then
                If Not AssignDirectToClinic Then
                    CaseloadClinic.SaveList(caseloads)
                Else
                    CaseloadClinic.SaveListAndLocalAgencyCaseload(caseloads)
                End If
                FundAllocation.SaveClinics()
                PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.SavedSuccess)
            Else
                PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.NoneSaved)
            End If

        Else
            Dim trialCaseLoad As List(Of CaseloadTrialClinic) = New List(Of CaseloadTrialClinic)(AllocationItems.Count)
            For Each trialitem As AllocationItem In AllocationItems
                Dim tempAllocationItem As AllocationItem = trialitem
                trialCaseLoad.Add(New CaseloadTrialClinic() With {
                                          .ID = tempAllocationItem.CaseloadID,
                                          .Version = tempAllocationItem.CaseloadVersion,
                                          .CaseloadAmount = If(tempAllocationItem.AssignedCaseload.HasValue, tempAllocationItem.AssignedCaseload.Value, 0),
                                          .CalculatedCaseloadAmount = tempAllocationItem.CalculatedCaseload,
                                          .IsPublished = Me.IsPublished,
                                          .FiscalYearID = Me.SelectedFiscalYearID,
                                          .ClinicID = tempAllocationItem.AgencyID,
                                          .AllocationAmount = tempAllocationItem.AssignedFunding.GetValueOrDefault(),
                                          .CalculatedAllocationAmount = trialitem.CalculatedFunding.GetValueOrDefault(),
                                          .TrialAllocationName = m_TrialAllocationname
                                          })

            Next
            If trialCaseLoad.Count > 0 Then
                If Not AssignDirectToClinic Then
                    CaseloadTrialClinic.SaveList(trialCaseLoad, Nothing)
                Else
                    CaseloadTrialClinic.SaveListAndLocalAgencyCaseload(trialCaseLoad, Nothing)
                End If

                PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.SavedSuccess)
            Else
                PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.NoneSaved)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes the state agency's own caseload only when CaseloadAmount is above 0; Nothing or 0
    ''' writes nothing and posts no message. A live save writes a CaseloadStateAgency, a trial save
    ''' a CaseloadTrialStateAgency that also carries fund ID, state allocation and trial name; both
    ''' are built with Version 1. The comment thread is saved first so its ID can be stored on the
    ''' record.
    ''' </summary>
    Private Sub SaveStateAgencyCaseload(IsTrialAllocation As Boolean)
        If CaseloadAmount > 0 Then
            If Not IsTrialAllocation Then
                'save State agency records 
                StateAgencyCaseload = New CaseloadStateAgency() With {
                                      .CaseloadAmount = CInt(CaseloadAmount),
                                      .FiscalYearID = Me.SelectedFiscalYearID,
                                      .StateAgencyID = Me.SelectedAgencyID,
                                      .Version = 1}
                If ThreadedCommentsVM.SaveCommentThread(False) Then
                    StateAgencyCaseload.CommentThreadID = ThreadedCommentsVM.CommentThreadID
                End If
                CaseloadStateAgency.Save(StateAgencyCaseload)
            Else

                'save to the trial agency table
                Dim trialCaseLoad As CaseloadTrialStateAgency = New CaseloadTrialStateAgency() With {.TrialAllocationName = m_TrialAllocationname,
                                      .FundID = FundAllocation.FundID,
                                      .StateAllocation = Me.StateFundAllocation,
                                      .CaseloadAmount = CInt(CaseloadAmount),
                                      .FiscalYearID = Me.SelectedFiscalYearID,
                                      .StateAgencyID = Me.SelectedAgencyID,
                                      .Version = 1}
                If ThreadedCommentsVM.SaveCommentThread(False) Then
                    trialCaseLoad.CommentThreadID = ThreadedCommentsVM.CommentThreadID
                End If
                CaseloadTrialStateAgency.Save(trialCaseLoad)
            End If
            PostStatusMessage(StringTable.CaseLoad.Allocation.Messages.StateSavedSuccess)
        End If


    End Sub

    ''' <summary>
    ''' Collects every error instead of stopping at the first: the total assigned caseload may not
    ''' exceed CaseloadAmount (500 available with 520 assigned fails), an error is added unless
    ''' FundAllocation.FundID equals 1 and FundRemaining is not negative, and each item with
    ''' negative caseload or funding adds its own error. Save reads IsValid afterwards.
    ''' </summary>
    Private Sub Validate()
        If CaseloadAmount.HasValue AndAlso CaseloadAmount.Value < CaseloadAllocated Then
            AddValidationError("CaseloadAllocated", String.Format(StringTable.CaseLoad.Allocation.Errors.AllocationOutOfRange, CaseloadAmount.ToString()), MessageType.Erratum)
        End If

        If FundAllocation.FundID <> 1 OrElse FundRemaining < 0 Then
            AddValidationError("NoFundAllocation", StringTable.Finance.FundAllocation.ValidationErrorMessages.NoFundAllocation, MessageType.Erratum)
        End If

        For Each item As AllocationItem In AllocationItems
            If item.AssignedCaseload.HasValue AndAlso item.AssignedCaseload.Value < 0 Then
                AddValidationError("AssignedCaseload", String.Format(StringTable.CaseLoad.Allocation.Errors.NegativeAllocation, item.Name), MessageType.Erratum)
            End If
            If item.AssignedFunding.HasValue AndAlso item.AssignedFunding.Value < 0 Then
                AddValidationError("AssignedFunding", String.Format(StringTable.Finance.FundAllocation.ValidationErrorMessages.AllocationRequired, item.Name), MessageType.Erratum)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles a trial chosen in the retrieval popup: the trial name and IsTrial are set first, the
    ''' selector moves to the trial's state or local agency, and the reload then takes its trial
    ''' path.
    ''' </summary>
    Private Sub OpenTrialAllocation(SelectedTrialAllocation As CaseloadTrialAllocation)
        m_TrialAllocationname = SelectedTrialAllocation.TrialAllocationName
        IsTrial = True

        If SelectedTrialAllocation.IsStateAllocation Then
            FundSelectorVM.SetSelectedAgency(SelectedTrialAllocation.StateAgencyID, True)
        Else
            FundSelectorVM.SetSelectedAgency(SelectedTrialAllocation.LocalAgencyID, False)

        End If
        UpdateAllocations()
    End Sub

    ''' <summary>
    ''' One grid row, backed by either a local agency caseload record with its FundAllocationDetail
    ''' or a clinic caseload record with its FundAllocationDetailClinic; each getter and setter uses
    ''' whichever pair the constructor supplied. Edits go straight into those records, which the
    ''' parent's save methods read, and assigned caseload or funding edits raise AssignmentsChanged.
    ''' </summary>
    Public Class AllocationItem
        Inherits ViewModelBase

#Region " Events "

        ''' <summary>
        ''' Raised by the assigned caseload and funding setters and by the per-row use-calculated
        ''' commands; the parent subscribes when it loads items.
        ''' </summary>
        Public Event AssignmentsChanged()

#End Region 'Events

        Public Sub New(caseload As CaseloadLocalAgency,
                       funding As FundAllocationDetail,
                       FiscalYearStartDate As Date)
            CaseloadAgency = caseload
            Me.Funding = funding
            Me.m_FiscalYearStartDate = FiscalYearStartDate
        End Sub

        Public Sub New(caseload As CaseloadClinic,
                       funding As FundAllocationDetailClinic,
                       FiscalYearStartDate As Date)
            CaseloadClinic = caseload
            Me.FundingClinic = funding
            Me.m_FiscalYearStartDate = FiscalYearStartDate
        End Sub

        ''' <summary>
        ''' Only the agency pair or the clinic pair is set, depending on the constructor used; the
        ''' other stays Nothing.
        ''' </summary>
        Private m_CaseloadAgency As CaseloadLocalAgency
        Private m_CaseloadClinic As CaseloadClinic
        Private m_Funding As FundAllocationDetail
        Private m_FundingClinic As FundAllocationDetailClinic

        Private Property CaseloadAgency As CaseloadLocalAgency
            Get
                Return m_CaseloadAgency
            End Get
            Set(value As CaseloadLocalAgency)
                m_CaseloadAgency = value
                ' The loaded caseload amount is captured once as CurrentCaseload, so later edits
                ' to AssignedCaseload leave it unchanged.
                If value IsNot Nothing Then CurrentCaseload = value.CaseloadAmount
            End Set
        End Property

        Private Property CaseloadClinic As CaseloadClinic
            Get
                Return m_CaseloadClinic
            End Get
            Set(value As CaseloadClinic)
                m_CaseloadClinic = value
                If value IsNot Nothing Then CurrentCaseload = value.CaseloadAmount
            End Set
        End Property

        Private Property Funding As FundAllocationDetail
            Get
                Return m_Funding
            End Get
            Set(value As FundAllocationDetail)
                m_Funding = value
                ' The loaded funding goes into the backing field, so CurrentFunding keeps the
                ' amount as loaded while AssignedFunding edits the record.
                If value IsNot Nothing Then m_CurrentFunding = value.AllocationAmount
            End Set
        End Property

        Private Property FundingClinic As FundAllocationDetailClinic
            Get
                Return m_FundingClinic
            End Get
            Set(value As FundAllocationDetailClinic)
                m_FundingClinic = value
                If value IsNot Nothing Then m_CurrentFunding = value.AllocationAmount
            End Set
        End Property

        Private m_FiscalYearStartDate As DateTime

        Private m_RegionalAreaName As String

        Protected m_AssignedFunding As Nullable(Of Decimal)

        ''' <summary>
        ''' ID of the wrapped caseload record, written back as the record ID when saving.
        ''' </summary>
        Public ReadOnly Property CaseloadID As Integer
            Get
                If CaseloadAgency IsNot Nothing Then
                    Return CaseloadAgency.ID
                Else
                    Return CaseloadClinic.ID
                End If
            End Get
        End Property

        ''' <summary>
        ''' Version of the wrapped caseload record, passed back on save along with its ID.
        ''' </summary>
        Friend ReadOnly Property CaseloadVersion As Integer
            Get
                If CaseloadAgency IsNot Nothing Then
                    Return CaseloadAgency.Version
                Else
                    Return CaseloadClinic.Version
                End If
            End Get
        End Property

        ''' <summary>
        ''' Local agency ID for agency rows or clinic ID for clinic rows; the parent matches fund
        ''' rows and regional areas on this value.
        ''' </summary>
        Public ReadOnly Property AgencyID As Integer
            Get
                If CaseloadAgency IsNot Nothing Then
                    Return CaseloadAgency.LocalAgencyID
                Else
                    Return CaseloadClinic.ClinicID
                End If
            End Get
        End Property

        ''' <summary>
        ''' A clinic row whose record has no loaded Clinic shows an empty name.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                If CaseloadAgency IsNot Nothing Then
                    Return CaseloadAgency.LocalAgency.DisplayName
                Else
                    If CaseloadClinic.Clinic Is Nothing Then Return String.Empty
                    Return CaseloadClinic.Clinic.DisplayName
                End If
            End Get
        End Property

        ''' <summary>
        ''' Looked up on first read and cached in m_RegionalAreaName. A clinic row uses its clinic's
        ''' effective regional area at the fiscal year start; an agency row uses the area of the
        ''' agency's first cached clinic. When no area is found the field stays an empty string,
        ''' which counts as not yet looked up, so later reads repeat the lookup.
        ''' </summary>
        Public Property RegionalAreaName As String
            Get
                If m_RegionalAreaName = "" Then
                    If CaseloadClinic Is Nothing OrElse CaseloadClinic.ClinicID = 0 Then
                        m_RegionalAreaName = String.Empty
                        ' Get a Local Agency's Regional Area.
                        If CaseloadAgency IsNot Nothing Then
                            Dim clincid As Integer = Model.Clinic.GetFirstClinicIDByLocalAgencyFromCache(CaseloadAgency.LocalAgencyID)
                            If clincid > 0 Then
                                Dim ra_C As RegionalAreaClinic = RegionalArea.GetEffectiveRegionalAreaForClinic(clincid, m_FiscalYearStartDate)
                                If ra_C IsNot Nothing Then
                                    Dim ra As RegionalArea = RegionalArea.GetRegionalArea(ra_C.RegionalAreaID)
                                    m_RegionalAreaName = ra.DisplayName
                                End If
                            End If
                        End If
                    Else
                        m_RegionalAreaName = String.Empty
                        Dim ra_C As RegionalAreaClinic = RegionalArea.GetEffectiveRegionalAreaForClinic(CaseloadClinic.ClinicID, m_FiscalYearStartDate)
                        If ra_C IsNot Nothing Then
                            Dim ra As RegionalArea = RegionalArea.GetRegionalArea(ra_C.RegionalAreaID)
                            m_RegionalAreaName = ra.DisplayName
                        End If
                    End If
                End If

                Return m_RegionalAreaName
            End Get
            Set(value As String)
                m_RegionalAreaName = value
            End Set
        End Property

        ''' <summary>
        ''' Prior-year participation divided by prior-year caseload as a fraction; both must be
        ''' positive, otherwise Nothing. Example: 45 participants against a caseload of 50 give 0.9.
        ''' </summary>
        Public ReadOnly Property PriorYearAchievement As Nullable(Of Double)
            Get
                If CaseloadAgency IsNot Nothing AndAlso
                   CaseloadAgency.PriorYearCaseload > 0 AndAlso
                   CaseloadAgency.PriorYearParticipation > 0 Then
                    'By using casts to Double, we get a fractional result instead of an integer.
                    Return CDbl(CaseloadAgency.PriorYearParticipation) _
                                / CDbl(CaseloadAgency.PriorYearCaseload)
                ElseIf CaseloadClinic IsNot Nothing AndAlso
                       CaseloadClinic.PriorYearCaseload > 0 AndAlso
                       CaseloadClinic.PriorYearParticipation > 0 Then
                    'By using casts to Double, we get a fractional result instead of an integer
                    Return CDbl(CaseloadClinic.PriorYearParticipation) _
                                / CDbl(CaseloadClinic.PriorYearCaseload)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Stored on the wrapped caseload record, so values written by RunCalculation are saved as
        ''' the calculated caseload amount; the setter is open to this assembly and derived types.
        ''' </summary>
        Public Property CalculatedCaseload As Nullable(Of Integer)
            Get
                If CaseloadAgency IsNot Nothing Then
                    Return CaseloadAgency.CalculatedCaseloadAmount
                Else
                    Return CaseloadClinic.CalculatedCaseloadAmount
                End If
            End Get
            Protected Friend Set(value As Nullable(Of Integer))
                If CaseloadAgency IsNot Nothing Then
                    CaseloadAgency.CalculatedCaseloadAmount = value
                Else
                    CaseloadClinic.CalculatedCaseloadAmount = value
                End If
                RaisePropertyChanged("CalculatedCaseload")
            End Set
        End Property

        ''' <summary>
        ''' A stored amount of 0 or less reads as Nothing, so the grid shows an empty cell, and
        ''' setting Nothing stores 0. Every set raises AssignmentsChanged, even when the value is
        ''' unchanged.
        ''' </summary>
        Public Property AssignedCaseload As Nullable(Of Integer)
            Get
                If CaseloadAgency IsNot Nothing Then
                    If CaseloadAgency.CaseloadAmount > 0 Then
                        Return CaseloadAgency.CaseloadAmount
                    Else
                        Return Nothing
                    End If
                Else
                    If CaseloadClinic.CaseloadAmount > 0 Then
                        Return CaseloadClinic.CaseloadAmount
                    Else
                        Return Nothing
                    End If
                End If
            End Get
            Set(value As Nullable(Of Integer))
                If CaseloadAgency IsNot Nothing Then
                    CaseloadAgency.CaseloadAmount = value.GetValueOrDefault
                Else
                    CaseloadClinic.CaseloadAmount = value.GetValueOrDefault
                End If
                RaisePropertyChanged("AssignedCaseload")
                RaiseEvent AssignmentsChanged()
            End Set
        End Property

        Private m_CurrentCaseload As Integer
        Public Property CurrentCaseload As Integer
            Get
                Return m_CurrentCaseload
            End Get
            Set(value As Integer)
                m_CurrentCaseload = value
            End Set
        End Property

        ''' <summary>
        ''' Reads from whichever fund row is present and reports Nothing unless the stored
        ''' calculated amount is positive; setting Nothing stores 0.
        ''' </summary>
        Public Property CalculatedFunding As Nullable(Of Decimal)
            Get
                If Funding IsNot Nothing AndAlso Funding.CalculatedAllocationAmount > 0 Then
                    Return Funding.CalculatedAllocationAmount
                ElseIf FundingClinic IsNot Nothing AndAlso FundingClinic.CalculatedAllocationAmount > 0 Then
                    Return FundingClinic.CalculatedAllocationAmount
                Else
                    Return Nothing
                End If
            End Get
            Protected Friend Set(value As Nullable(Of Decimal))
                If Funding IsNot Nothing Then
                    Funding.CalculatedAllocationAmount = If(value.HasValue, value.Value, 0D)
                ElseIf FundingClinic IsNot Nothing Then
                    FundingClinic.CalculatedAllocationAmount = If(value.HasValue, value.Value, 0D)
                End If
                RaisePropertyChanged("CalculatedFunding")
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored allocation amount even when it is 0, unlike AssignedCaseload; setting
        ''' Nothing stores 0 and raises AssignmentsChanged.
        ''' </summary>
        Public Property AssignedFunding As Nullable(Of Decimal)
            Get
                If Funding IsNot Nothing Then
                    Return Funding.AllocationAmount
                Else
                    Return FundingClinic.AllocationAmount
                End If
            End Get
            Set(value As Nullable(Of Decimal))
                If Funding IsNot Nothing Then
                    Funding.AllocationAmount = If(value.HasValue, value.Value, 0D)
                Else
                    FundingClinic.AllocationAmount = If(value.HasValue, value.Value, 0D)
                End If
                RaisePropertyChanged("AssignedFunding")
                RaiseEvent AssignmentsChanged()
            End Set
        End Property

        Private m_CurrentFunding As Decimal
        Public Property CurrentFunding As Decimal
            Get
                Return m_CurrentFunding
            End Get
            Set(value As Decimal)
                m_CurrentFunding = value
            End Set
        End Property

        Public ReadOnly Property UseCalculatedCaseloadCommand() As ICommand
            Get
                ' Per-row form of the parent's use-all command; when a value is copied the setter
                ' already raises AssignmentsChanged, and the event is raised once more here.
                Return New RelayCommand(Sub(o)
                                            CopyCalculatedCaseload()
                                            RaiseEvent AssignmentsChanged()
                                        End Sub)
            End Get
        End Property

        Public ReadOnly Property UseCalculatedFundCommand() As ICommand
            Get
                Return New RelayCommand(Sub(o)
                                            CopyCalculatedFunding()
                                            RaiseEvent AssignmentsChanged()
                                        End Sub)
            End Get
        End Property

        Friend Sub CopyCalculatedCaseload()
            'do not overwrite an existing allocation with no amount
            If CalculatedCaseload.HasValue Then
                AssignedCaseload = CalculatedCaseload.Value
            End If
        End Sub

        Friend Sub CopyCalculatedFunding()
            'do not overwrite an existing allocation with no amount
            If CalculatedFunding.HasValue Then
                AssignedFunding = CalculatedFunding.Value
            End If
        End Sub

    End Class 'AllocationItem

#End Region 'Methods

#Region " Properties "

#Region " Backing Fields "

    Private Property StateAgencyCaseload As CaseloadStateAgency
    Private Property IsTrial As Boolean
    Private m_IsNewTrialAllocation As Boolean = False
    Private m_FundAllocation As FundAllocation

    Private m_NameEntryPopup As NameEntry
    Private m_RetrieveTrialAllocationPopup As RetrieveTrialAllocation
    Private m_ThreadedCommentsVM As ThreadedComments

    ''' <summary>
    ''' Name of the opened or newly entered trial; Nothing means live data. It is passed to the
    ''' loaders and written on every trial row.
    ''' </summary>
    Private m_TrialAllocationname As String

#End Region 'Backing Fields

    ''' <summary>
    ''' True when the selected ID is one of the custom algorithm IDs; IsCalculationButtonEnabled
    ''' accepts this instead of a positive ID.
    ''' </summary>
    Private ReadOnly Property IsCustomCalculationSelected As Boolean
        Get
            Return CaseloadAlgorithm.CustomAlgorithmIDs.Contains(SelectedCalculationID)
        End Get
    End Property

    ''' <summary>
    ''' Replacing the allocation changes what several derived properties read, so their change
    ''' notifications are raised here.
    ''' </summary>
    Private Property FundAllocation As FundAllocation
        Get
            Return m_FundAllocation
        End Get
        Set(value As FundAllocation)
            m_FundAllocation = value
            RaisePropertyChanged("StateFundAllocation")
            RaisePropertyChanged("FundRemaining")
            RaisePropertyChanged("IsPublished")
        End Set
    End Property

    ''' <summary>
    ''' Read from system configuration on each access; it decides whether a state agency allocates
    ''' to local agencies or directly to clinics.
    ''' </summary>
    Private ReadOnly Property AssignDirectToClinic As Boolean
        Get
            Return SystemConfiguration.Current.CaseloadAllocateDirectToClinic
        End Get
    End Property

#Region " Private "

    ''' <summary>
    ''' Added to CaseloadAllocated for a local agency with direct clinic assignment;
    ''' UpdateAllocations resets it to 0.
    ''' </summary>
    Private Property ClinicAssignedCaseload As Integer


    Private m_NsaFundID As Nullable(Of Integer)
    ''' <summary>
    ''' Looked up through Fund.GetFundIDByExpenseRevenueCategory at the fiscal year start and cached
    ''' until FundSelectorChanged clears it; a fiscal year must be selected when it is first read.
    ''' </summary>
    Private ReadOnly Property NsaFundID As Integer
        Get
            If m_NsaFundID Is Nothing Then
                m_NsaFundID = Fund.GetFundIDByExpenseRevenueCategory(2, SelectedFiscalYear.StartDate)
            End If
            Return m_NsaFundID
        End Get
    End Property

    ''' <summary>
    ''' Caches repeated formula calculations.
    ''' </summary>
    ''' <remarks>
    ''' This dictionary associates a calculation's formula with
    ''' the calculation ID. Because the formulas do not change
    ''' in the course of a session, they are cached in the
    ''' dictionary as they are retrieved from the database.
    ''' </remarks>
    Private Property FormulaCache() As Dictionary(Of Integer, String)
#End Region 'Private

#Region " Help Link "

    Public Property m_HelpLink As String
    ''' <summary>
    ''' Falls back to the caseload allocation help entry whenever no link has been set.
    ''' </summary>
    Public Overrides Property HelpLink As String
        Get
            If String.IsNullOrEmpty(m_HelpLink) Then
                m_HelpLink = Help.Caseload_and_NSA_Allocation
            End If
            Return m_HelpLink
        End Get
        Set(value As String)
            m_HelpLink = value
            RaisePropertyChanged("HelpLink")
        End Set
    End Property

#End Region 'Help Link 

    Public Property NameEntryPopup() As NameEntry
        Get
            Return m_NameEntryPopup
        End Get
        Private Set(value As NameEntry)
            m_NameEntryPopup = value
            RaisePropertyChanged("NameEntryPopup")
        End Set
    End Property


    Public Property RetrieveTrialAllocationPopup() As RetrieveTrialAllocation
        Get
            Return m_RetrieveTrialAllocationPopup
        End Get
        Private Set(value As RetrieveTrialAllocation)
            m_RetrieveTrialAllocationPopup = value
            RaisePropertyChanged("RetrieveTrialAllocationPopup")
        End Set
    End Property

    ''' <summary>
    ''' Created on first read: it attaches to the state caseload's comment thread when
    ''' StateAgencyCaseload holds a nonzero thread ID, otherwise it starts empty. Comment add, edit
    ''' and delete events mark this page dirty through NotifyThreadedCommentsUpdated.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                If Me.StateAgencyCaseload IsNot Nothing AndAlso
                    Me.StateAgencyCaseload.CommentThreadID.HasValue AndAlso
                    Me.StateAgencyCaseload.CommentThreadID.Value Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = Me.StateAgencyCaseload.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If

                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated

            End If
            Return m_ThreadedCommentsVM
        End Get

    End Property

    Public Property AllocationItems() As List(Of AllocationItem)
        Get
            Return m_AllocationItems
        End Get
        Private Set(value As List(Of AllocationItem))
            m_AllocationItems = value
            RaisePropertyChanged("AllocationItems")
        End Set
    End Property

    Public Property RegionalAreaAllocationItems() As List(Of AllocationItem)
        Get
            Return m_RegionalAreaAllocationItems
        End Get
        Private Set(value As List(Of AllocationItem))
            m_RegionalAreaAllocationItems = value
            RaisePropertyChanged("RegionalAreaAllocationItems")
        End Set
    End Property

    Private m_AllocationItems As List(Of AllocationItem)
    Private m_RegionalAreaAllocationItems As List(Of AllocationItem)

    Public ReadOnly Property Calculations() As Dictionary(Of Integer, String)
        Get
            Return m_Calculations
        End Get
    End Property

    ''' <summary>
    ''' A new ID fetches its formula once and caches it in FormulaCache; setting the same ID again
    ''' returns at once without notifications. The button-enabled and selected flags depend on the
    ''' ID, so they are notified too.
    ''' </summary>
    Public Property SelectedCalculationID() As Integer
        Get
            Return m_SelectedCalculationID
        End Get
        Set(value As Integer)
            If m_SelectedCalculationID = value Then Return
            m_SelectedCalculationID = value
            If FormulaCache.ContainsKey(m_SelectedCalculationID) Then
                SelectedCalculationFormula = FormulaCache(m_SelectedCalculationID)
            Else
                SelectedCalculationFormula = Algorithm.GetFormula(SelectedCalculationID)
                FormulaCache.Add(m_SelectedCalculationID, SelectedCalculationFormula)
            End If
            RaisePropertyChanged("SelectedCalculationID")
            RaisePropertyChanged("IsCalculationButtonEnabled")
            RaisePropertyChanged("IsCalculationSelected")
        End Set
    End Property

    Public ReadOnly Property IsCalculationSelected As Boolean
        Get
            Return SelectedCalculationID > 0
        End Get
    End Property

    Private m_Calculations As Dictionary(Of Integer, String)
    Private m_SelectedCalculationID As Integer

    Public Property SelectedCalculationFormula() As String
        Get
            Return m_SelectedCalculationFormula
        End Get
        Private Set(value As String)
            m_SelectedCalculationFormula = value
            RaisePropertyChanged("SelectedCalculationFormula")
        End Set
    End Property

    Private m_SelectedCalculationFormula As String

    Public ReadOnly Property IsCalculationButtonEnabled As Boolean
        Get
            ' The calculate button needs a positive or custom calculation ID and at least one
            ' loaded item.
            Return (IsCalculationSelected Or IsCustomCalculationSelected) And (AllocationItems IsNot Nothing AndAlso AllocationItems.Count > 0)
        End Get
    End Property

#Region " Fund Selector "

    Public Property FundSelectorVM() As FundSelector
        Get
            Return m_FundSelectorVM
        End Get
        Private Set(value As FundSelector)
            m_FundSelectorVM = value
        End Set
    End Property

    Private m_FundSelectorVM As FundSelector

    Public ReadOnly Property SelectedFiscalYear As FiscalYear
        Get
            Return If(FundSelectorVM IsNot Nothing, FundSelectorVM.SelectedFiscalYear, Nothing)
        End Get
    End Property

    Public ReadOnly Property SelectedFiscalYearID As Integer
        Get
            Return If(FundSelectorVM IsNot Nothing AndAlso FundSelectorVM.SelectedFiscalYear IsNot Nothing, FundSelectorVM.SelectedFiscalYear.ID, 0)
        End Get
    End Property

    Public ReadOnly Property SelectedAgencyID As Integer
        Get
            Return If(FundSelectorVM IsNot Nothing AndAlso FundSelectorVM.SelectedAgency IsNot Nothing, FundSelectorVM.SelectedAgency.ID, 0)
        End Get
    End Property

    Public ReadOnly Property SelectedAgencyType As FundSelector.Agency.AgencyTypeEnum
        Get
            ' With no agency selected the type defaults to State, which also picks the state
            ' branches in FundRemaining and in the save path.
            Return If(SelectedAgencyID > 0, FundSelectorVM.SelectedAgency.AgencyType, FundSelector.Agency.AgencyTypeEnum.State)
        End Get
    End Property


    Public ReadOnly Property AgencyTypeHeader As String
        Get
            ' Column header reads Agency only for a state agency allocating to local agencies, and
            ' Clinic in every other case.
            Return If(SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State And Not AssignDirectToClinic, "Agency", "Clinic")
        End Get
    End Property

    Public ReadOnly Property RegionalAreaHeader() As String
        Get
            Return SystemConfiguration.Current.RegionalAreaName
        End Get
    End Property

    Public ReadOnly Property RegionalAreaExpanderHeader() As String
        Get
            Return "Totals for " & SystemConfiguration.Current.RegionalAreaName
        End Get
    End Property

    ''' <summary>
    ''' Every set, including those made while loading, marks the page dirty and recomputes allocated
    ''' totals; UpdateAllocations clears the dirty flag afterwards.
    ''' </summary>
    Public Property CaseloadAmount As Nullable(Of Integer)
        Get
            Return m_CaseloadAmount
        End Get
        Set(value As Nullable(Of Integer))
            PageIsDirty = True
            m_CaseloadAmount = value
            RaisePropertyChanged("CaseloadAmount")
            UpdateAllocatedTotals()
        End Set
    End Property

    Public Property CaseloadAllocated As Integer
        Get
            Return m_CaseloadAllocated
        End Get
        Private Set(value As Integer)
            m_CaseloadAllocated = value
            RaisePropertyChanged("CaseloadAllocated")
        End Set
    End Property

    ''' <summary>
    ''' Setting the per-case amount at once recalculates every row's CalculatedFunding from its
    ''' assigned caseload.
    ''' </summary>
    Public Property FundAmountPerCase As Nullable(Of Decimal)
        Get
            Return m_FundAmountPerCase
        End Get
        Set(value As Nullable(Of Decimal))
            m_FundAmountPerCase = value
            RaisePropertyChanged("FundAmountPerCase")
            UpdateCalculatedFunding()
        End Set
    End Property

    Public Property FundTotal As Integer
        Get
            Return m_FundTotal
        End Get
        Private Set(value As Integer)
            m_FundTotal = value
            RaisePropertyChanged("FundTotal")
            RaisePropertyChanged("FundRemaining")
        End Set
    End Property

    ''' <summary>
    ''' Stored on the current FundAllocation, so a Load method that replaces that object also
    ''' replaces the value; with no allocation it reads 0 and a set only marks the page dirty.
    ''' </summary>
    Public Property StateFundAllocation As Decimal
        Get
            Return If(FundAllocation IsNot Nothing, FundAllocation.StateAllocation, Decimal.Zero)
        End Get
        Set(value As Decimal)
            If FundAllocation IsNot Nothing Then FundAllocation.StateAllocation = value
            PageIsDirty = True
            RaisePropertyChanged("StateFundAllocation")
            RaisePropertyChanged("FundRemaining")
        End Set
    End Property

    Public Property FundAllocated As Integer
        Get
            Return m_FundAllocated
        End Get
        Private Set(value As Integer)
            m_FundAllocated = value
            RaisePropertyChanged("FundAllocated")
            RaisePropertyChanged("FundRemaining")
        End Set
    End Property

    ''' <summary>
    ''' For a state agency its own allocation is also subtracted. Example: FundTotal 100000,
    ''' FundAllocated 80000 and StateFundAllocation 5000 leave 15000 for a state agency and 20000
    ''' for a local one.
    ''' </summary>
    Public ReadOnly Property FundRemaining As Decimal
        Get
            If SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State Then
                Return (FundTotal - FundAllocated) - StateFundAllocation
            Else
                Return (FundTotal - FundAllocated)
            End If
        End Get
    End Property

    Public ReadOnly Property IsUseRegionalArea() As Boolean
        Get
            Return SystemConfiguration.Current.UseRegionalArea
        End Get
    End Property

    ''' <summary>
    ''' Stored on FundAllocation and copied onto each caseload record when saving.
    ''' </summary>
    Public Property IsPublished As Boolean
        Get
            Return If(FundAllocation IsNot Nothing, FundAllocation.IsPublished, False)
        End Get
        Set(value As Boolean)
            If FundAllocation IsNot Nothing Then FundAllocation.IsPublished = value
            RaisePropertyChanged("IsPublished")
            'Do not allow a set of Publish with out setting the IsPageDirty to True.
            PageIsDirty = True
        End Set
    End Property

    Public ReadOnly Property IsStateCaseloadEditable() As Boolean
        Get
            ' Editable for a state agency, or for any agency when allocation goes directly to
            ' clinics.
            Return SelectedAgencyType = FundSelector.Agency.AgencyTypeEnum.State Or AssignDirectToClinic
        End Get

    End Property
#Region "Backing Fields"

    Private m_CaseloadAmount As Nullable(Of Integer)
    Private m_CaseloadAllocated As Integer
    Private m_FundAmountPerCase As Nullable(Of Decimal)
    Private m_FundTotal As Integer
    Private m_FundAllocated As Integer

#End Region 'Backing Fields

#End Region 'Fund Selector

#End Region 'Properties

End Class 'CaseloadFundAllocation
