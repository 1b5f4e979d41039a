Imports System.Threading
Imports System.Windows.Input

Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Services
Imports Tormevo.Framework
Imports Tormevo.Model

''' <summary>
''' View model for a participant's risk contact. It keeps an assigned list and an available list
''' of risk contact details, runs the system assignment engine, applies presumptive-eligibility
''' rules, and saves through ISavable.
''' </summary>
Public Class RiskContactVM

    Inherits ViewModelBase
    Implements ISavable

#Region "Constructor"
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentApplication)
    End Sub

    ''' <summary>
    ''' Opens the risk page of the application's individual: its risk contact (or a new one dated
    ''' today), the history and the presumptive risk factor; then, off the UI thread, the system
    ''' risk factors are recomputed (an unlocked contact drops its earlier system factors first) and
    ''' the assigned, available and drop-down lists are built, and the popup takes the lists.
    ''' </summary>
    Public Sub New(ByVal _Application As Application)
        m_Application = _Application
        m_Individual = _Application.Individual
        m_ScanningDialogsVM = New ScanningDialogsControlVM()
        m_AssignedRiskContactDetailsList = New ThreadSafeObservableCollection(Of RiskContactDetailVM)
        m_AvailableRiskContactDetailsList = New ThreadSafeObservableCollection(Of RiskContactDetailVM)
        m_DropDownAvailableRiskCodeList = New ThreadSafeObservableCollection(Of RiskCode)
        m_SelectedAvailableRiskContactDetailList = New ThreadSafeObservableCollection(Of RiskContactDetailVM)
        m_SysAssignedRiskFactorList = New List(Of RiskFactor)
        m_SysSuggestedAssignedRiskFactorList = New List(Of RiskFactor)

        InitializeRiskContactHistory()
        Initialize()
        If m_RiskContact.RiskContactDetails Is Nothing Then m_RiskContact.RiskContactDetails = New List(Of RiskContactDetail)
        GetPresumptiveRiskFactor()

        StartAsynchronousTasksWithCallBack(New Action() {
            Sub()
                If Not m_RiskContact.IsLockedAfterCertification Then
                    RemovePreviouslyAssignedSysRiskFactors()
                    ComputeSystemAssignedRiskFactors()
                End If
                InitializeAssignedRiskContactDetails()
                InitializeAvailableRiskContactDetails()
                InitializeDropDownAvailableRiskFactorList()
            End Sub}, AddressOf AsyncInitCompleteCallBack)
    End Sub


    Private Sub AsyncInitCompleteCallBack()
        SelectRiskFactorsVM.DropDownAvailableRiskCodeList = Me.DropDownAvailableRiskCodeList

        SelectRiskFactorsVM.AvailableRiskContactDetailsList = Me.AvailableRiskContactDetailsList

        ' The popup's dirty flag is cleared after the lists are copied in, so loading never
        ' counts as a user edit.
        SelectRiskFactorsVM.PageIsDirty = False
        If SaveEnabled = False Then
            Me.PageIsDirty = False
        End If

        ' `And` evaluates both sides, so the three lists are read even when SaveEnabled is
        ' False and must be non-null here. A suggested factor, any existing detail or any
        ' stripped system detail leaves the page dirty, so leaving without saving prompts.
        If SaveEnabled = True And (m_SysSuggestedAssignedRiskFactorList.Count > 0 OrElse m_RiskContact.RiskContactDetails.Count > 0 OrElse m_RemovePreviouslyAssignedSysRCD.Count > 0) Then
            PageIsDirty = True
        End If

        Me.IsPageLoading = False
        RaisePropertyChanged("IsPageLoading")
    End Sub

#End Region

#Region "Risk Factor Group Data"

    Private m_SelectedAssignedRiskContactDetail As RiskContactDetailVM
    Public Property SelectedAssignedRiskContactDetail() As RiskContactDetailVM
        Get
            Return m_SelectedAssignedRiskContactDetail
        End Get
        Set(ByVal value As RiskContactDetailVM)
            m_SelectedAssignedRiskContactDetail = value
            RaisePropertyChanged("SelectedAssignedRiskContactDetail")
        End Set
    End Property

    Private m_RiskContact As RiskContact
    Public ReadOnly Property RiskContact() As RiskContact
        Get
            Return m_RiskContact
        End Get

    End Property

    Private m_DefaultRiskFactor As RiskFactor
    Public ReadOnly Property DefaultRiskFactor() As RiskFactor
        Get
            Return m_DefaultRiskFactor
        End Get
    End Property

    ''' <summary>
    ''' Shared field behind an instance property, so every instance of this screen sees the
    ''' value most recently loaded by GetPresumptiveRiskFactor.
    ''' </summary>
    Private Shared m_PresumptiveRiskFactor As RiskFactor
    Public ReadOnly Property PresumptiveRiskFactor() As RiskFactor
        Get
            Return m_PresumptiveRiskFactor
        End Get
    End Property

    Private m_AssignedRiskContactDetailsList As ThreadSafeObservableCollection(Of RiskContactDetailVM)
    Private m_AvailableRiskContactDetailsList As ThreadSafeObservableCollection(Of RiskContactDetailVM)
    Private m_DropDownAvailableRiskCodeList As ThreadSafeObservableCollection(Of RiskCode)
    Private m_SelectedAvailableRiskContactDetailList As ThreadSafeObservableCollection(Of RiskContactDetailVM)
    Public Property SelectedAvailableRiskContactDetailList() As ThreadSafeObservableCollection(Of RiskContactDetailVM)
        Get
            Return m_SelectedAvailableRiskContactDetailList
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of RiskContactDetailVM))
            m_SelectedAvailableRiskContactDetailList = value
        End Set
    End Property


    Private m_SelectedDropDownRiskCode As RiskCode
    Public Property SelectedDropDownRiskCode() As RiskCode
        Get
            Return m_SelectedDropDownRiskCode
        End Get
        Set(ByVal value As RiskCode)
            m_SelectedDropDownRiskCode = value
            RaisePropertyChanged("SelectedDropDownRiskCode")
        End Set
    End Property

    Private m_RemovePreviouslyAssignedSysRCD As List(Of RiskContactDetail)
    Public Property AssignedRiskContactDetailsList() As ThreadSafeObservableCollection(Of RiskContactDetailVM)
        Get
            Return m_AssignedRiskContactDetailsList
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of RiskContactDetailVM))
            m_AssignedRiskContactDetailsList = value
            RaisePropertyChanged("AssignedRiskContactDetailsList")
        End Set
    End Property


    Public Property AvailableRiskContactDetailsList() As ThreadSafeObservableCollection(Of RiskContactDetailVM)
        Get
            Return m_AvailableRiskContactDetailsList
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of RiskContactDetailVM))
            m_AvailableRiskContactDetailsList = value
            RaisePropertyChanged("AvailableRiskContactDetailsList")
        End Set
    End Property

    Public Property DropDownAvailableRiskCodeList() As ThreadSafeObservableCollection(Of RiskCode)
        Get
            Return m_DropDownAvailableRiskCodeList
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of RiskCode))
            m_DropDownAvailableRiskCodeList = value
            RaisePropertyChanged("DropDownAvailableRiskCodeList")
        End Set
    End Property

    Private m_SysAssignedRiskFactorList As List(Of RiskFactor)
    Private m_SysSuggestedAssignedRiskFactorList As List(Of RiskFactor)


    Public ReadOnly Property IsHighRiskIndicatorVisible As Boolean
        Get
            If SystemConfiguration.Current.AssignHighRisks = True Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

#End Region

#Region "Risk Contact Data"
    Public Property ContactDate As Date
        Get
            Return m_RiskContact.ContactDate
        End Get
        Set(ByVal value As Date)
            m_RiskContact.ContactDate = value
        End Set
    End Property

    ''' <summary>
    ''' The setter ignores the value and always stamps the logged-in user.
    ''' </summary>
    Public Property ContactStaff As String
        Get
            Return m_RiskContact.ContactStaffAppUser.UserName
        End Get
        Set(ByVal value As String)
            m_RiskContact.ContactStaffAppUser = AppUser.LoggedInUser
        End Set
    End Property


#End Region

#Region "Scanning Properties"
    Private m_ContactScanDoc As ContactScannedDocument
    Public Property ContactScanDoc As ContactScannedDocument
        Get
            Return m_ContactScanDoc
        End Get
        Set(ByVal value As ContactScannedDocument)
            m_ContactScanDoc = value
            RaisePropertyChanged("ContactScanDoc")
        End Set
    End Property

    Private m_ScanningDialogsVM As ScanningDialogsControlVM
    Public ReadOnly Property ScanningDialogsVM() As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

#End Region

#Region "Validation Summary Error Box"
    Public Overrides ReadOnly Property ValidationErrors() As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim errors = MyBase.ValidationErrors
            For Each ARCD In AssignedRiskContactDetailsList
                errors = errors.Concat(ARCD.ValidationErrors)
            Next

            For Each ARCD In AvailableRiskContactDetailsList.Except(AssignedRiskContactDetailsList)
                errors = errors.Concat(ARCD.ValidationErrors)
            Next

            Return errors
        End Get
    End Property

#End Region

#Region "Screen Mode Definitions"

    Private m_ShowPopup As Boolean

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property RiskContactHistory() As ThreadSafeObservableCollection(Of RiskContactHistoryItemVM)
        Get
            Return m_RiskContactHistory
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of RiskContactHistoryItemVM))
            m_RiskContactHistory = value
            RaisePropertyChanged("RiskContactHistory")
        End Set
    End Property
    Public Property SelectedRiskContactHistoryItem() As RiskContactHistoryItemVM
        Get
            Return m_SelectedRiskContactHistoryItem
        End Get
        Set(ByVal value As RiskContactHistoryItemVM)
            m_SelectedRiskContactHistoryItem = value
            RaisePropertyChanged("SelectedRiskContactHistoryItem")
        End Set
    End Property


    Private m_RiskContactHistory As ThreadSafeObservableCollection(Of RiskContactHistoryItemVM)
    Private m_SelectedRiskContactHistoryItem As RiskContactHistoryItemVM

    Private m_IsRiskContactHistoryVisible As Boolean
    Public ReadOnly Property IsRiskContactHistoryVisible As Boolean
        Get
            Return m_IsRiskContactHistoryVisible
        End Get
    End Property


    ''' <summary>
    ''' Created once, so the OnRiskCodeAdded handler is attached only once. The popup shares
    ''' this screen's MessageBoxVM, which is created here if needed.
    ''' </summary>
    Private m_SelectRiskFactors As SelectRiskFactors
    Public ReadOnly Property SelectRiskFactorsVM As SelectRiskFactors
        Get
            If m_SelectRiskFactors Is Nothing Then
                m_SelectRiskFactors = New SelectRiskFactors()
                AddHandler m_SelectRiskFactors.OnRiskCodeAdded, AddressOf OnPopupRiskCodeAdded
                If MessageBoxVM Is Nothing Then MessageBoxVM = New MessageBoxVM
                m_SelectRiskFactors.MessageBoxVM = MessageBoxVM
            End If
            Return m_SelectRiskFactors
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Each read re-fetches the application from Cache by IndividualID. Code that uses
    ''' m_Application directly sees the copy held at the last read. If the field is Nothing it
    ''' stays Nothing.
    ''' </summary>
    Dim m_Application As Application
    Private ReadOnly Property Application As Application
        Get
            If m_Application IsNot Nothing Then
                m_Application = Model.Cache.Retrieve(Of Application)(m_Application.IndividualID)
            End If

            Return m_Application
        End Get
    End Property

    ''' <summary>
    ''' Each read re-fetches from Cache as Woman or Child depending on IsWoman.
    ''' </summary>
    Private m_Individual As Individual
    Private ReadOnly Property Individual As Individual
        Get
            If m_Individual IsNot Nothing Then
                If m_Individual.IsWoman = True Then
                    m_Individual = Model.Cache.Retrieve(Of Woman)(m_Individual.ID)
                Else
                    m_Individual = Model.Cache.Retrieve(Of Child)(m_Individual.ID)
                End If
            End If
            Return m_Individual
        End Get
    End Property

    Private m_SaveEnabled As Boolean
    Public Property SaveEnabled() As Boolean
        Get
            Return m_SaveEnabled
        End Get
        Set(ByVal value As Boolean)
            m_SaveEnabled = value
            RaisePropertyChanged("SaveEnabled")
        End Set
    End Property


#Region "Save Commands"
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand( _
                (AddressOf OnSave))
        End Get
    End Property

    ''' <summary>
    ''' The three events fire only after a successful save: update time, then current applicant,
    ''' then forward navigation.
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)
        If Save() Then


            EventAggregatorService.EventService.GetEvent(Of SavePageUpdateTime).Publish(Nothing)
            EventAggregatorService.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(Individual)
            EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateForwardEvent)().Publish(Nothing)



        End If

    End Sub

#End Region

#Region "Cancel Commands"
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand( _
                (AddressOf OnCancel))
        End Get
    End Property

    ''' <summary>
    ''' A dirty page that cannot be saved is discarded without a prompt.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        If Me.PageIsDirty Then
            If SaveEnabled Then
                ShowMessageBox(StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayMessage, _
                      StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayMessageTitle, _
                      MessageBoxButton.YesNoCancel, _
                      MessageBoxImage.Question, _
                      AddressOf OnCancelConfirm, False)
            Else
                PageIsDirty = False
                EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)

            End If
        Else
            EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Yes navigates only if the save succeeds; Cancel leaves the page as it is. The return
    ''' value is always Nothing.
    ''' </summary>
    Private Function OnCancelConfirm(ByVal e As MessageBoxButtonPressedEventArgs) As MessageBoxVM.AButtonPressedEventHandler
        If e.Result = MessageBoxResult.Yes Then
            'Call onsave and then navigate 
            OnSave(Nothing)
        ElseIf e.Result = MessageBoxResult.No Then
            'This will execute on No
            Me.PageIsDirty = False
            EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
        End If
        Return Nothing

    End Function
#End Region

#Region "PopUpOkay button"
    Public ReadOnly Property PopUpOkayCommand() As ICommand
        Get
            Return New RelayCommand( _
                (AddressOf OnPopUpOkay))
        End Get
    End Property


    ''' <summary>
    ''' The popup's list becomes this screen's list before the apply step runs, so popup
    ''' selections are what get applied.
    ''' </summary>
    Private Sub OnPopupRiskCodeAdded()
        AvailableRiskContactDetailsList = SelectRiskFactorsVM.AvailableRiskContactDetailsList
        OnPopUpOkay(Nothing)
    End Sub

    ''' <summary>
    ''' Applies popup checkbox state to the assigned list. With an empty available list nothing
    ''' is applied and the popup stays open.
    ''' </summary>
    Private Sub OnPopUpOkay(ByVal NavigateTo As Object)
        ClearAllValidationErrors()
        If IsValid Then
            Dim prFRDVM As RiskContactDetailVM
            If AvailableRiskContactDetailsList.Count > 0 Then
                ' The presumptive rules apply only to the Pregnant category.
                If m_Application.WICCategory.ID = WicCategory.Pregnant Then
                    'need to check if the presumptive risk is assigned and if assigned then check if was ever 
                    'presumptively eligible if they are then do not assign the presumptive risk else assign the risk.
                    prFRDVM = AssignedRiskContactDetailsList.Where(Function(_ARCD) _ARCD.RiskFactor.ID = m_PresumptiveRiskFactor.ID).SingleOrDefault()
                    ' SingleOrDefault throws if either list holds the presumptive factor
                    ' twice; each list keeps at most one entry per risk factor ID.
                    Dim prFRDVM2 As RiskContactDetailVM = AvailableRiskContactDetailsList.Where(Function(_ARCD) _ARCD.RiskFactor.ID = m_PresumptiveRiskFactor.ID).SingleOrDefault()

                    If prFRDVM2 IsNot Nothing Then
                        If prFRDVM2.IsSelected = True Then
                            ' A newly selected presumptive factor goes through
                            ' OnPresumptiveWarning. A woman already presumptively certified is
                            ' asked first; anyone else takes the Yes path directly.
                            If prFRDVM Is Nothing Then
                                ' The cast assumes a category 1 individual is a Woman; any
                                ' other type throws here.
                                If DirectCast(m_Individual, Woman).WasEverPresumptivelyCertified() Then
                                    ShowMessageBox(String.Format(StringTable.RiskContact.InformationalMessages.AlreadyPresumptiveCertified, m_Individual.FullName), "Presumptive Eligible", MessageBoxButton.YesNo, MessageBoxImage.Question, prFRDVM2, AddressOf OnPresumptiveWarning, False, False)
                                Else
                                    OnPresumptiveWarning(New MessageBoxButtonPressedEventArgs(MessageBoxResult.Yes, prFRDVM2))
                                End If
                                ' The other selections are applied only through
                                ' OnPresumptiveWarning, so answering No leaves the assigned
                                ' list unchanged.
                                Return
                            End If
                        Else
                            ' An unselected presumptive factor leaves the assigned list only
                            ' when the application status is 1 or 4.
                            If prFRDVM IsNot Nothing Then
                                If m_Application.ApplicationStatusID.Equals(1) OrElse m_Application.ApplicationStatusID.Equals(4) Then
                                    m_AssignedRiskContactDetailsList.Remove(prFRDVM)
                                End If
                            End If
                        End If
                    End If
                End If

                PopupOkayContinue()
            End If
        Else
            'Invalid state. Show the validation errors summary and quit without doing anything else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub


    ''' <summary>
    ''' On Yes the presumptive detail is added before PopupOkayContinue runs. Because it is
    ''' selected, the sync loop keeps it instead of removing it.
    ''' </summary>
    Private Sub OnPresumptiveWarning(ByVal Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            m_AssignedRiskContactDetailsList.Add(DirectCast(Param.PassedParameter, RiskContactDetailVM))
            'If yes remove the default risk factor from the assigned list.
            RemoveDefaultRiskfactorForPresumptivelyEligiblePregnantWoman()
            PopupOkayContinue()
        End If
    End Sub

    'Sub to be used when not coming from warning message box
    Private Sub PopupOkayContinue()
        'now loop though the avaiable risk factor list and check if its selected or not if its selected and not added to the assigned list then add otherwise do nothing
        For Each ARDVM In AvailableRiskContactDetailsList
            ' Entries are matched to the assigned list by RiskFactor.ID, so the removed object
            ' is the assigned instance, which may differ from the available one.
            Dim _ID = ARDVM.RiskFactor.ID
            Dim _ARD = AssignedRiskContactDetailsList.Where(Function(_ARCD) _ARCD.RiskFactor.ID = _ID).FirstOrDefault()
            If _ARD IsNot Nothing Then
                If ARDVM.IsSelected = False Then
                    m_AssignedRiskContactDetailsList.Remove(_ARD)
                    PageIsDirty = True
                End If
            Else
                If ARDVM.IsSelected = True Then
                    m_AssignedRiskContactDetailsList.Add(ARDVM)
                    PageIsDirty = True
                End If
            End If
        Next

        'empty the seletected list of the data grid
        SelectedAvailableRiskContactDetailList.Clear()


        'Empty the dropdown selection for the risk code
        SelectedDropDownRiskCode = Nothing

        'remove the risk codes in the dropdown list
        DropDownAvailableRiskCodeList.Clear()

        'add the default risk factor to audit the risk contact
        EnterDefaultRiskfactor()
        ' EnterDefaultRiskfactor runs before sorting so a default added to an empty list lands
        ' in order. The dropdown is cleared first and then rebuilt, so it holds only codes
        ' still unselected.
        SortByRiskType(AvailableRiskContactDetailsList)
        SortByRiskType(AssignedRiskContactDetailsList)
        'reintilize the dropdown values for the risk code.
        InitializeDropDownAvailableRiskFactorList()

        RaisePropertyChanged("AvailableRiskContactDetailsList", "AssignedRiskContactDetailsList", "DropDownAvailableRiskCodeList")

        IsValidationErrorSummaryVisible = False


        'Close the popup
        ShowPopup = False
        RaisePropertyChanged()


    End Sub


#End Region

#Region "Add Risk Factor Command"
    Public ReadOnly Property AddRiskFactorCommand() As ICommand
        Get
            Return New RelayCommand( _
                (AddressOf OnAddRiskFactor), Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Selects only the first available detail with the chosen code, even when several risk
    ''' factors share that code. The apply path runs even when nothing matched. Afterwards the
    ''' popup view model is re-pointed at the rebuilt lists so both views stay in step.
    ''' </summary>
    Private Sub OnAddRiskFactor(ByVal NavigateTo As Object)
        ClearAllValidationErrors()
        If SelectedDropDownRiskCode IsNot Nothing Then
            Dim RFDVM = AvailableRiskContactDetailsList.Where(Function(RCDVM) RCDVM.RiskFactor.RiskCode.ID = SelectedDropDownRiskCode.ID).FirstOrDefault()
            If RFDVM IsNot Nothing Then
                RFDVM.IsSelected = True
            End If
            'Call ok for the same page when adding from dropdown. The setter for this list will raise notifypropertychanged
            OnPopUpOkay("Nothing")
            SelectRiskFactorsVM.SelectedDropDownRiskCode = Nothing
            SelectRiskFactorsVM.AvailableRiskContactDetailsList = AvailableRiskContactDetailsList
            SelectRiskFactorsVM.DropDownAvailableRiskCodeList = DropDownAvailableRiskCodeList
        End If
    End Sub

#End Region

#Region "DataGrid KeyPress GridAction"
    Public ReadOnly Property DataGridSpaceBarKeyPressCommand() As ICommand
        Get
            Return New RelayCommand( _
                (AddressOf DataGridSpaceBarKeyPress))
        End Get
    End Property
    ''' <summary>
    ''' Space toggles selection only on deletable rows. Any exception, including a parameter of
    ''' the wrong type, is swallowed and the key is ignored.
    ''' </summary>
    Private Sub DataGridSpaceBarKeyPress(ByVal e As Object)
        Try
            Dim ev = DirectCast(e, EventParameters)
            If DirectCast(ev.EventArgs, KeyEventArgs).Key = Key.Space Then

                Dim riskContactDetail As RiskContactDetailVM = ev.CommandParameter

                If riskContactDetail.IsDeleteAvailable = True Then

                    If riskContactDetail.IsSelected = False Then
                        riskContactDetail.IsSelected = True
                    Else
                        riskContactDetail.IsSelected = False
                    End If

                End If

            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region


#Region "Double Click for decativated Risk Factors"


    Public ReadOnly Property DataGridMouseDoubleClickCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf DataGridMouseDoubleClick)
        End Get
    End Property

    ''' <summary>
    ''' TryCast makes anything other than a RiskContactDetailVM a no-op.
    ''' </summary>
    Private Sub DataGridMouseDoubleClick(ByVal e As Object)

        Dim riskContactDetail As RiskContactDetailVM = TryCast(e, RiskContactDetailVM)
        If riskContactDetail IsNot Nothing Then
            If riskContactDetail.IsDeleteAvailable = True Then
                If riskContactDetail.IsSelected = False Then
                    riskContactDetail.IsSelected = True
                Else
                    riskContactDetail.IsSelected = False
                End If

            End If
        End If

    End Sub
#End Region

#Region "ComboDialog Command Properties"
    Public ReadOnly Property SelectRiskFactorsCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf SelectRiskFactors, Function() Not PageIsReadOnly)
        End Get
    End Property
    Private Sub SelectRiskFactors(ByVal NavigateTo As Object)

        'This will invoke the show property changed event notified 
        SelectRiskFactorsVM.ShowPopup = True
        RaisePropertyChanged("AvailableRiskContactDetailsList", "AssignedRiskContactDetailsList", "DropDownAvailableRiskCodeList")

    End Sub
#End Region

#Region "PopUpCancel button"
    Public ReadOnly Property PopUpCancelCommand() As ICommand
        Get
            Return New RelayCommand( _
                 (AddressOf OnPopUpCancel))
        End Get
    End Property

    ''' <summary>
    ''' The assigned list is untouched; only popup checkbox state is reset.
    ''' </summary>
    Private Sub OnPopUpCancel(ByVal NavigateTo As Object)

        'Close the popup
        ShowPopup = False
        'Return back whatever state was present when popup was opened.
        InitializeAvailableRiskContactDetails()
        RaisePropertyChanged("AvailableRiskContactDetailsList", "AssignedRiskContactDetailsList", "DropDownAvailableRiskCodeList")

    End Sub

#End Region

#Region "Deleteing the Assigned Risk on Command Button"
    Public ReadOnly Property UnSelectRiskFactorCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand( _
                (AddressOf OnUnSelectRiskFactor), Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Yes deselects the detail and re-runs the popup OK path. The entry leaves the assigned
    ''' list only if the same risk factor ID is in the available list and now unselected.
    ''' </summary>
    Private Sub OnUnSelectRiskFactorConfirm(ByVal e As MessageBoxButtonPressedEventArgs)
        'Handle the MessageBoxVM Popup result from View
        If e.Result = MessageBoxResult.Yes Then

            Dim assignedDetail As RiskContactDetailVM = AssignedRiskContactDetailsList.Where(Function(_RCDVM) _RCDVM.RiskFactor.ID = Me.SelectedAssignedRiskContactDetail.RiskFactor.ID).SingleOrDefault()
            Dim availableDetail As RiskContactDetailVM = If(AvailableRiskContactDetailsList.Where(Function(_RCDVM) _RCDVM.RiskFactor.ID = Me.SelectedAssignedRiskContactDetail.RiskFactor.ID).SingleOrDefault(), assignedDetail)
            If assignedDetail IsNot Nothing Then
                If availableDetail IsNot Nothing Then
                    availableDetail.IsSelected = False
                    OnPopUpOkay("Nothing")
                End If
            End If

        End If

    End Sub

    Private Sub OnUnSelectRiskFactor(ByVal NavigateTo As Object)
        ClearAllValidationErrors()
        If SelectedAssignedRiskContactDetail IsNot Nothing Then
            ShowMessageBox(StringTable.RiskContact.InformationalMessages.RFDeleteConfirm, _
                  "Delete Confirmation", _
                  MessageBoxButton.YesNo, _
                  MessageBoxImage.Question, _
                  AddressOf OnUnSelectRiskFactorConfirm, False)
        End If
    End Sub
#End Region


#Region "Scan Commands"
    Public ReadOnly Property IsScanButtonEnabled() As Boolean
        Get
            If AssignedRiskContactDetailsList.Count > 0 AndAlso Not PageIsReadOnly Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' OnScan and OnScannedDocumentList give the dialog the same permission code; keep all
    ''' three values in step.
    ''' </summary>
    Public ReadOnly Property ScanCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnScan, Function() _
               SecurityManager.HasUpdateAccess(10102, Me.IsScanButtonEnabled))
        End Get
    End Property

    Private Sub OnScan(ByVal param As Object)
        m_ScanningDialogsVM.AppPermissionCode = 10102
        m_ScanningDialogsVM.OpenScannerDialog(m_RiskContact.ScannedDocuments, AddressOf Me.OnScannerSaveButtonPressed, Nothing)

    End Sub

    Private Sub OnScannerSaveButtonPressed()
        PageIsDirty = True

        'The Raise Property Changed for enable/disable will get the
        'scan button from the base contact VM to enable/disable itself

        Me.RaisePropertyChanged("IsViewScannedDocumentListButtonEnabled")

    End Sub


#End Region

#Region "View Scanned Document List"

    Public ReadOnly Property IsViewScannedDocumentListButtonEnabled() As Boolean
        Get
            If RiskContact IsNot Nothing AndAlso RiskContact.ScannedDocuments.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property ScannedDocumentListCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnScannedDocumentList, Function() _
                                    SecurityManager.HasAccess(10102, Me.IsViewScannedDocumentListButtonEnabled))
        End Get
    End Property

    Private Sub OnScannedDocumentList(ByVal param As Object)
        m_ScanningDialogsVM.AppPermissionCode = 10102
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(m_RiskContact.ScannedDocuments, AddressOf Me.OnScannedDocumentListSaveButtonPressed, Nothing)

    End Sub

    ''' <summary>
    ''' This adds to the current dirty state: the page becomes dirty when the dialog changed
    ''' something, and earlier edits stay flagged.
    ''' </summary>
    Private Sub OnScannedDocumentListSaveButtonPressed()
        PageIsDirty = PageIsDirty OrElse ScanningDialogsVM.PageIsDirty

        Me.RaisePropertyChanged("IsViewScannedDocumentListButtonEnabled")
    End Sub

#End Region

    ''' <summary>
    ''' Temporary files and the in-memory document list are cleared before base unload.
    ''' </summary>
    Public Overrides Sub Unload()
        'this will be called after the navigation
        FileService.Current.ClearIsolatedStorageFiles()
        If m_RiskContact.ScannedDocuments IsNot Nothing AndAlso m_RiskContact.ScannedDocuments.Count > 0 Then
            m_RiskContact.ScannedDocuments.Clear()
        End If
        MyBase.Unload()
    End Sub

#Region "Initilize Setters"
    Private Sub Initialize()
        Dim rc As RiskContact = m_Application.RiskContact
        If rc IsNot Nothing Then
            m_RiskContact = rc
            ' A reopened contact is re-dated to today, so saving it restamps the contact date.
            m_RiskContact.ContactDate = TormevoDate.Today
            GetDefaultRiskFactor()
        Else
            InitializeNewRiskContact()
        End If
        If RiskContactHistory IsNot Nothing AndAlso RiskContactHistory.Count > 0 Then
            SelectedRiskContactHistoryItem = RiskContactHistory(0)
        End If
        ' Saving needs write permission code 10013 and a page that is not read-only.
        SaveEnabled = Not SecurityManager.IsReadOnly(10013, False) AndAlso Not PageIsReadOnly

    End Sub


    Private Sub InitializeRiskContactHistory()
        Dim list As IList(Of RiskContactHistoryItemVM) = New List(Of RiskContactHistoryItemVM)()
        Dim riskContactHistoryList = RiskContact.GetRiskContactHistory(m_Individual.ID)
        If riskContactHistoryList IsNot Nothing AndAlso riskContactHistoryList.Count > 0 Then
            m_IsRiskContactHistoryVisible = True
            ' History is ordered by contact date ascending, so item 0, which gets selected, is
            ' the oldest contact.
            riskContactHistoryList = riskContactHistoryList.OrderBy(Function(x) x.Item1.ContactDate).ToList()
            For Each RC In riskContactHistoryList
                list.Add(New RiskContactHistoryItemVM(RC, m_ScanningDialogsVM))
            Next
            SelectedRiskContactHistoryItem = list(0)
            RaisePropertyChanged("IsRiskContactHistoryVisible")
            RaisePropertyChanged("RiskContactHistory")
        End If
        m_RiskContactHistory = New ThreadSafeObservableCollection(Of RiskContactHistoryItemVM)(list)

    End Sub

    Private Sub InitializeNewRiskContact()
        m_RiskContact = New RiskContact()
        m_RiskContact.ContactStaffAppUser = AppUser.LoggedInUser
        m_RiskContact.ContactDate = TormevoDate.Today
        m_RiskContact.Individual = m_Individual
        GetDefaultRiskFactor()
    End Sub


    ''' <summary>
    ''' Merges saved details, all marked selected, with the system-suggested factors. Entries
    ''' are matched on Code plus SubCode and the first one wins, so a saved detail hides a
    ''' suggested factor with the same code.
    ''' </summary>
    Private Sub InitializeAssignedRiskContactDetails()
        Dim AvaiableRFList As New ThreadSafeObservableCollection(Of RiskContactDetailVM)
        Dim AssignedRCDListTemp As ThreadSafeObservableCollection(Of RiskContactDetailVM) = RiskContactDetailVM.GiveAssignedRiskDetailsList(m_RiskContact.RiskContactDetails)
        For Each RCD As RiskContactDetailVM In AssignedRCDListTemp
            RCD.IsSelected = True ' the ones that are fetched from the database makes it selected .
            If AvaiableRFList.Count > 0 Then
                Dim cnt As Integer = AvaiableRFList.Where(Function(_risks) _risks.RiskFactor.RiskCode.Code = RCD.RiskFactor.RiskCode.Code AndAlso _
                                                                           _risks.RiskFactor.RiskCode.SubCode = RCD.RiskFactor.RiskCode.SubCode).Count
                If cnt <= 0 Then
                    AvaiableRFList.Add(RCD)
                End If
            Else
                AvaiableRFList.Add(RCD)
            End If
        Next

        If (m_SysSuggestedAssignedRiskFactorList.Count > 0) Then
            Dim SuggestedRFList = RiskContactDetailVM.GiveAvailableRiskConactDetailVMList(m_SysSuggestedAssignedRiskFactorList)
            For Each RCD As RiskContactDetailVM In SuggestedRFList
                RCD.IsSelected = True
                If AvaiableRFList.Count > 0 Then
                    Dim cnt As Integer = AvaiableRFList.Where(Function(_risks) _risks.RiskFactor.RiskCode.Code = RCD.RiskFactor.RiskCode.Code AndAlso _
                                                                               _risks.RiskFactor.RiskCode.SubCode = RCD.RiskFactor.RiskCode.SubCode).Count
                    If cnt <= 0 Then
                        AvaiableRFList.Add(RCD)
                    End If
                Else
                    AvaiableRFList.Add(RCD)
                End If
            Next
        End If

        ' The merged list is sorted before it is assigned.
        SortByRiskType(AvaiableRFList)
        AssignedRiskContactDetailsList = AvaiableRFList

        If AssignedRiskContactDetailsList IsNot Nothing AndAlso AssignedRiskContactDetailsList.Count > 0 Then
            'This was not being initilized hence scan button was not being enabled immediately after assigning risk factors.
            If AssignedRiskContactDetailsList.Count > 0 Then
                SelectedAssignedRiskContactDetail = AssignedRiskContactDetailsList(0)
            End If
        End If
        RaisePropertyChanged("IsScanButtonEnabled")
    End Sub

    ''' <summary>
    ''' Rebuilds the available list in place from the individual's data, which discards unsaved
    ''' checkbox changes. Assignment type System factors are never offered here.
    ''' </summary>
    Private Sub InitializeAvailableRiskContactDetails()
        AvailableRiskContactDetailsList.Clear()
        Dim AvailableRiskFactorList As List(Of RiskFactor) = RiskContactDetailVM.AvailableRiskFactorList(m_Individual)
        If AvailableRiskFactorList.Count > 0 Then
            Dim list As IList(Of RiskContactDetailVM) = RiskContactDetailVM.GiveAvailableRiskConactDetailVMList(AvailableRiskFactorList)
            For Each riskContactDetailVM As RiskContactDetailVM In list
                If riskContactDetailVM.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.System Then
                    'It is a system assigned risk factor so do not add that to the available risk factor list.
                Else
                    AvailableRiskContactDetailsList.Add(riskContactDetailVM)
                End If
            Next
        End If


        'Put the assigned risk factors in place of their entries in the available list so they show as selected.
        If m_AssignedRiskContactDetailsList.Count > 0 AndAlso m_AvailableRiskContactDetailsList.Count > 0 Then

            For Each AssignedRiskFactorVM As RiskContactDetailVM In m_AssignedRiskContactDetailsList

                ' For assignment types other than System and Override, the assigned view model
                ' replaces the matching available one, so both lists hold the same object and a
                ' checkbox change shows in both. `Not X = Both Or Y` reads as
                ' `(Not (X = Both)) Or Y`, so a Both entry is put back only when it is
                ' CPA-assigned; otherwise it is dropped from the available list.
                If AssignedRiskFactorVM.RiskFactor.RiskFactorAssignmentTypeID <> RiskFactorAssignmentType.System AndAlso AssignedRiskFactorVM.RiskFactor.RiskFactorAssignmentTypeID <> RiskFactorAssignmentType.Override Then
                    Dim _ID = AssignedRiskFactorVM.RiskContactDetail.RiskFactor.ID
                    Dim AvlRiskFactorVM = m_AvailableRiskContactDetailsList.Where(Function(_Item2) _Item2.RiskFactor.ID = _ID).FirstOrDefault()
                    If AvlRiskFactorVM IsNot Nothing Then
                        m_AvailableRiskContactDetailsList.Remove(AvlRiskFactorVM)

                        If Not AssignedRiskFactorVM.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.Both Or AssignedRiskFactorVM.IsCPAAssigned = True Then
                            m_AvailableRiskContactDetailsList.Add(AssignedRiskFactorVM)
                        End If

                    End If

                End If

                ' An Override assigned detail takes the place of its available entry only when
                ' one exists; otherwise it stays out of the available list.
                If AssignedRiskFactorVM.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.Override Then
                    Dim _ID2 = AssignedRiskFactorVM.RiskContactDetail.RiskFactorID
                    Dim AvlRiskFactorVM2 = m_AvailableRiskContactDetailsList.Where(Function(_Item2) _Item2.RiskFactor.ID = _ID2).FirstOrDefault()
                    If AvlRiskFactorVM2 IsNot Nothing Then
                        m_AvailableRiskContactDetailsList.Remove(AvlRiskFactorVM2)
                        m_AvailableRiskContactDetailsList.Add(AssignedRiskFactorVM)
                    End If
                End If

            Next

        Else
            ' Runs when either list is empty, so an empty assigned list gets the default risk
            ' factor.
            EnterDefaultRiskfactor()
            SortByRiskType(AssignedRiskContactDetailsList)
            RaisePropertyChanged("IsScanButtonEnabled")
        End If

        ' Any available entry of a type other than CPA that is left unselected gets
        ' HasCPAOverridden set to True. Save copies this flag onto stored details, and
        ' RemovePreviouslyAssignedSysRiskFactors keeps only details whose flag is True.
        For Each DetailVM In AvailableRiskContactDetailsList
            If DetailVM.RiskFactor.RiskFactorAssignmentTypeID <> RiskFactorAssignmentType.CPA Then
                If DetailVM.IsSelected = False Then
                    DetailVM.RiskContactDetail.HasCPAOverridden = True
                End If
            End If
        Next
        'Sort the available contact details for ascending order
        SortByRiskType(AvailableRiskContactDetailsList)
    End Sub


    ''' <summary>
    ''' Adds each code once, only for unselected entries that pass the child age check.
    ''' </summary>
    Private Sub InitializeDropDownAvailableRiskFactorList()

        For Each RFDVM In AvailableRiskContactDetailsList
            'Check if the Child meets the age range for the risk factor
            If CheckChildMeetsAgeRequirement(RFDVM) = False Then
                'Child does not meet age range for the risk factor so ignore
            Else
                'Only add risk code to dropdown list if it has not been selected and it is not already been added
                If RFDVM.IsSelected = False And Not DropDownAvailableRiskCodeList.Contains(RFDVM.RiskFactor.RiskCode) Then
                    DropDownAvailableRiskCodeList.Add(RFDVM.RiskFactor.RiskCode)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns True for anyone who is not a child. For a child, only the single hard-coded code
    ''' is tested: its threshold operator is applied to age in months. For example, with a
    ''' less-than operator and a threshold of 12, a 14-month-old is excluded.
    ''' </summary>
    Private Function CheckChildMeetsAgeRequirement(ByVal DetailVM As RiskContactDetailVM) As Boolean
        'Return true if not a child, has a missing DoB, or the risk code does not apply to Children,
        'otherwise run the age range test and return true if it passes, false otherwise.
        Dim result As Boolean = True

        If m_Individual IsNot Nothing AndAlso m_Individual.IsChild Then
            Dim Age As New Age(m_Individual.DateOfBirth, TormevoDate.Today.Date)

            'Nasty hardcoding because no such information in the DB for a dropdown list
            If DetailVM.RiskFactor.RiskCode.Code = "383" AndAlso DetailVM.RiskFactor.RiskCode.SubCode = "0" AndAlso DetailVM.RiskFactor.RiskCode.InternalSubCode = "1" Then

                Dim CompFunc As Func(Of Decimal, Decimal, Boolean) = RiskFactorAssignmentEngine.GetOperator(DetailVM.RiskFactor.AssignmentThreshold.[Operator].OperatorNameEnum)

                If CompFunc(CType(Age.AgeInMonths, Decimal), DetailVM.RiskFactor.AssignmentThreshold.Value) = False Then
                    result = False
                End If
            End If
        End If

        Return result
    End Function


    ''' <summary>
    ''' Adds the default only when the assigned list is empty, so it acts as a floor and is
    ''' never added a second time. With no default factor the list stays empty and pre-save
    ''' validation reports it.
    ''' </summary>
    Private Sub EnterDefaultRiskfactor()

        If AssignedRiskContactDetailsList.Count = 0 Then
            If DefaultRiskFactor IsNot Nothing Then
                If AvailableRiskContactDetailsList.Count > 0 Then
                    Dim defRFDVM As RiskContactDetailVM = (From _Item In AvailableRiskContactDetailsList Where _Item.RiskFactor.ID = Me.DefaultRiskFactor.ID).FirstOrDefault()
                    If defRFDVM IsNot Nothing Then
                        If AssignedRiskContactDetailsList.Count > 0 Then
                            Dim cnt As Integer = AssignedRiskContactDetailsList.Where(Function(_risks) _risks.RiskFactor.RiskCode.Code = defRFDVM.RiskFactor.RiskCode.Code).Count
                            If cnt <= 0 Then
                                AssignedRiskContactDetailsList.Add(defRFDVM)
                            End If
                        Else
                            AssignedRiskContactDetailsList.Add(defRFDVM)
                        End If

                        defRFDVM.IsSelected = True
                        PostStatusMessage(defRFDVM.RiskFactor.RiskCode.Code & " " & StringTable.RiskContact.InformationalMessages.DefaultRiskFactor)
                        PageIsDirty = True

                        RaisePropertyChanged("AvailableRiskContactDetailsList", "AssignedRiskContactDetailsList")
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub GetPresumptiveRiskFactor()
        m_PresumptiveRiskFactor = RiskContact.GetPresumptiveRiskFactor()
    End Sub

    ''' <summary>
    ''' Only for the Pregnant category. The default is unselected both as the assigned object and as its
    ''' available entry, because they may be different instances.
    ''' </summary>
    Private Sub RemoveDefaultRiskfactorForPresumptivelyEligiblePregnantWoman()
        If m_Application.WICCategory.ID = WicCategory.Pregnant Then
            If DefaultRiskFactor IsNot Nothing Then
                If AssignedRiskContactDetailsList.Count > 0 Then
                    Dim defRFDVM As RiskContactDetailVM = (From _Item In AssignedRiskContactDetailsList Where _Item.RiskFactor.ID = Me.DefaultRiskFactor.ID).FirstOrDefault()
                    If defRFDVM IsNot Nothing Then
                        AssignedRiskContactDetailsList.Remove(defRFDVM)
                        defRFDVM.IsSelected = False

                        Dim defAvVM As RiskContactDetailVM = (From _Item In AvailableRiskContactDetailsList Where _Item.RiskFactor.ID = Me.DefaultRiskFactor.ID).FirstOrDefault()
                        If defAvVM IsNot Nothing Then
                            defAvVM.IsSelected = False
                        End If

                        RaisePropertyChanged("AvailableRiskContactDetailsList", "AssignedRiskContactDetailsList")
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears and refills the same collection instance so bindings and shared references stay
    ''' attached. Codes are compared as strings, so "1000" sorts before "902". The sort is
    ''' stable, so entries with equal codes keep their previous order.
    ''' </summary>
    Private Function SortByRiskType(ByRef RiskContactDetailsList As ThreadSafeObservableCollection(Of RiskContactDetailVM)) As ThreadSafeObservableCollection(Of RiskContactDetailVM)
        Dim sortedDetails As List(Of RiskContactDetailVM) = (From _Item In RiskContactDetailsList Order By _Item.RiskContactDetail.RiskFactor.RiskCode.Code).ToList()
        RiskContactDetailsList.Clear()
        For Each item In sortedDetails
            RiskContactDetailsList.Add(item)
        Next
        Return RiskContactDetailsList
    End Function


    ''' <summary>
    ''' Both branches make the same call with the same arguments, so a default is fetched for
    ''' any food age above 3 months. At 3 months or younger m_DefaultRiskFactor keeps whatever
    ''' value it already had.
    ''' </summary>
    Private Sub GetDefaultRiskFactor()
        Dim age As Age = New Age(m_Individual.DateOfBirth, TormevoDate.Today.Date)
        Dim wicCategory As WicCategory = m_Individual.GetWICCategory()
        If m_Individual IsNot Nothing Then
            'default assign the client risk factor 902 for the individuals 
            'that are greater than 11 months. 
            'Meaning they  are above 1 year.so pick the 902 
            If age.FoodAgeInMonths > 11 Then
                m_DefaultRiskFactor = RiskContact.GetDefaultRiskFactor(CInt(wicCategory), m_Individual.DateOfBirth)
            End If
            'default assign the client risk factor 901 for the individuals between 3 months and 1 year.  
            'Meaning for age 3 months < x < 1 year.
            If age.FoodAgeInMonths > 3 AndAlso age.FoodAgeInMonths < 12 Then
                m_DefaultRiskFactor = RiskContact.GetDefaultRiskFactor(CInt(wicCategory), m_Individual.DateOfBirth)
            End If
        End If
        'Note: This function does not assign anything for the individuals that are 3 months old or younger.
    End Sub

    ''' <summary>
    ''' Called from the parallel tasks, so all reads and writes go through a Monitor lock on
    ''' m_SysAssignedRiskFactorList. A factor is skipped if its ID is already on the contact or
    ''' already in the list. Empty input changes nothing.
    ''' </summary>
    Private Sub AddToSysAssignedRiskFactorList(ByVal RiskFactorList As IList(Of RiskFactor))

        Try
            System.Threading.Monitor.Enter(m_SysAssignedRiskFactorList)

            If RiskFactorList.Count > 0 Then
                For Each RF As RiskFactor In RiskFactorList
                    If m_RiskContact.RiskContactDetails.Count > 0 Then
                        If m_RiskContact.RiskContactDetails.Exists(Function(Item As RiskContactDetail) Item.RiskFactor.ID = RF.ID) = False AndAlso m_SysAssignedRiskFactorList.Exists(Function(Item As RiskFactor) Item.ID = RF.ID) = False Then
                            m_SysAssignedRiskFactorList.Add(RF)
                        End If
                    Else
                        If m_SysAssignedRiskFactorList.Exists(Function(Item As RiskFactor) Item.ID = RF.ID) = False Then
                            m_SysAssignedRiskFactorList.Add(RF)
                        End If
                    End If
                Next
            End If

        Finally
            System.Threading.Monitor.Exit(m_SysAssignedRiskFactorList)
        End Try

    End Sub

    Private Sub RemovePreviouslyAssignedSysRiskFactors()
        'Create a new list which needs to be removed from the risk factor list
        m_RemovePreviouslyAssignedSysRCD = New List(Of RiskContactDetail)
        ' `And` does not short-circuit, so RiskContactDetails is read even when m_RiskContact
        ' is Nothing; m_RiskContact must already be set before this runs.
        If m_RiskContact IsNot Nothing And m_RiskContact.RiskContactDetails.Count > 0 Then
            For Each RCD As RiskContactDetail In m_RiskContact.RiskContactDetails
                If RCD.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.Both OrElse RCD.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.System OrElse RCD.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.Override Then
                    ' Details with a null or False override flag are collected for removal;
                    ' only those explicitly set to True survive a reload.
                    If RCD.HasCPAOverridden.HasValue = False OrElse Not RCD.HasCPAOverridden Then
                        m_RemovePreviouslyAssignedSysRCD.Add(RCD)
                    End If
                End If
            Next
        End If
        ' Removal runs after the collection pass so RiskContactDetails is never changed while
        ' it is being enumerated.
        If m_RemovePreviouslyAssignedSysRCD.Count > 0 Then
            'Now that we have created a new list which needs to be removed loop through the list and remove the RCD ojbect from the parent Rc object
            For Each RCD As RiskContactDetail In m_RemovePreviouslyAssignedSysRCD
                If RCD IsNot Nothing Then
                    m_RiskContact.RemoveRiskContactDetail(RCD)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Runs eight assignment engine categories in parallel and waits for all of them. Each task
    ''' writes through AddToSysAssignedRiskFactorList, which serialises access to the shared
    ''' list. Every category is called with IsPregnancy False.
    ''' </summary>
    Private Sub ComputeSystemAssignedRiskFactors()
        'Start 8 threads to execute this method and wait for all 8 to complete.

        StartAsynchronousTasksAndWait(New Action() {
            Sub()
                Dim fac As New RiskFactorAssignmentEngine()
                Const IsPregnancy As Boolean = False
                AssignRiskFactorOnNonUiThread(AddressOf fac.AssignAnthropometricRiskFactors, Individual, IsPregnancy)
            End Sub,
            Sub()
                'Use the assignment engine to find out which RF are applicable to the Individual.
                Dim fac As New RiskFactorAssignmentEngine()
                Const IsPregnancy As Boolean = False
                AssignRiskFactorOnNonUiThread(AddressOf fac.AssignBioChemicalRiskFactors, Individual, IsPregnancy)
            End Sub,
            Sub()
                'Use the assignment engine to find out which RF are applicable to the Individual.
                Dim fac As New RiskFactorAssignmentEngine()
                Const IsPregnancy As Boolean = False
                AssignRiskFactorOnNonUiThread(AddressOf fac.AssignClinicalOrMedicalRiskFactors, Individual, IsPregnancy)
            End Sub,
            Sub()
                'Use the assignment engine to find out which RF are applicable to the Individual.
                Dim fac As New RiskFactorAssignmentEngine()
                Const IsPregnancy As Boolean = False
                AssignRiskFactorOnNonUiThread(AddressOf fac.AssignDietaryRiskFactors, Individual, IsPregnancy)
            End Sub,
            Sub()
                'Use the assignment engine to find out which RF are applicable to the Individual.
                Dim fac As New RiskFactorAssignmentEngine()
                Const IsPregnancy As Boolean = False
                AssignRiskFactorOnNonUiThread(AddressOf fac.AssignInappropriateNutritionPracticesRiskFactors, Individual, IsPregnancy)
            End Sub,
            Sub()
                'Use the assignment engine to find out which RF are applicable to the Individual.
                Dim fac As New RiskFactorAssignmentEngine()
                Const IsPregnancy As Boolean = False
                AssignRiskFactorOnNonUiThread(AddressOf fac.AssignMedicalHealthCondRiskFactors, Individual, IsPregnancy)
            End Sub,
            Sub()
                'Use the assignment engine to find out which RF are applicable to the Individual.
                Dim fac As New RiskFactorAssignmentEngine()
                Const IsPregnancy As Boolean = False
                AssignRiskFactorOnNonUiThread(AddressOf fac.AssignOtherRiskFactors, Individual, IsPregnancy)
            End Sub,
            Sub()
                'Use the assignment engine to find out which RF are applicable to the Individual.
                Dim fac As New RiskFactorAssignmentEngine()
                Const IsPregnancy As Boolean = False
                AssignRiskFactorOnNonUiThread(AddressOf fac.AssignWomanPregnancyInducedRiskFactors, Individual, IsPregnancy)
            End Sub})

        Dim HighRFList As List(Of RiskFactor) = New List(Of RiskFactor)

        Dim listToBeAddedtoRCD As List(Of RiskContactDetail) = New List(Of RiskContactDetail)

        ' Held while the list is split and read so no late writer can change it; it is
        ' released before details are added to the contact.
        Monitor.Enter(m_SysAssignedRiskFactorList)

        If m_SysAssignedRiskFactorList IsNot Nothing AndAlso m_SysAssignedRiskFactorList.Count > 0 Then
            'First get all the high risk factors
            'on the firsttime then get all the other risk factors and find the high risk from the low risk factors

            'Only PrimaryCondition and SecondaryCondition risk factors will pass high risk factor criteria

            For Each RF As RiskFactor In m_SysAssignedRiskFactorList
                ' Assignment type 3 factors are moved out to the suggested list. Only the
                ' remaining factors become new RiskContactDetail entries on the contact.
                If RF.RiskFactorAssignmentTypeID.Equals(3) Then
                    HighRFList.Add(RF)
                End If
            Next

            If HighRFList IsNot Nothing AndAlso HighRFList.Count > 0 Then
                'Now remove the high risk changed factors from the low risk factor list
                For Each RF As RiskFactor In HighRFList
                    ' Single cannot fail here because AddToSysAssignedRiskFactorList admits
                    ' each factor ID only once.
                    m_SysAssignedRiskFactorList.Remove(m_SysAssignedRiskFactorList.Where(Function(_R) _R.ID = RF.ID).Single)
                Next

                ' The suggested list is replaced only when at least one type 3 factor was
                ' found; otherwise its previous contents stay.
                m_SysSuggestedAssignedRiskFactorList = HighRFList

            End If

            For Each RF As RiskFactor In m_SysAssignedRiskFactorList
                Dim RCD As New RiskContactDetail()
                RCD.RiskFactor = RF
                listToBeAddedtoRCD.Add(RCD)
            Next

            ' High-risk flags are computed from the remaining non-type-3 factors. Flags are
            ' set only on details in listToBeAddedtoRCD, never on details already on the
            ' contact.
            If SystemConfiguration.Current.AssignHighRisks = True Then
                Dim HighRiskFactorList As List(Of RiskFactor) = Nothing
                StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                Dim fac As New RiskFactorAssignmentEngine()
                                                                HighRiskFactorList = fac.FindHighRiskFactors(Me.Individual, False, m_SysAssignedRiskFactorList)
                                                            End Sub})

                'Set the high risk bool value to true for the selected rcd of the high risk factor list
                If HighRiskFactorList IsNot Nothing AndAlso HighRiskFactorList.Count > 0 Then
                    For Each HRF In HighRiskFactorList
                        Dim RCD As RiskContactDetail = listToBeAddedtoRCD.Where(Function(_RCD) _RCD.RiskFactor.ID = HRF.ID).SingleOrDefault
                        If RCD IsNot Nothing Then
                            RCD.IsHighRisk = True
                        End If
                    Next
                End If
            End If
        End If

        Monitor.Exit(m_SysAssignedRiskFactorList)

        If (listToBeAddedtoRCD.Count > 0) Then
            For Each RCD As RiskContactDetail In listToBeAddedtoRCD
                m_RiskContact.AddRiskContactDetail(RCD)
            Next
        End If

        'For the Pregnant category, remove the presumptive risk factor when system risk factors were assigned.
        If Application.WICCategoryID = WicCategory.Pregnant Then
            ' m_PresumptiveRiskFactor must be loaded before this runs. SingleOrDefault throws
            ' if the contact holds the presumptive factor more than once.
            Dim prFRC As RiskContactDetail = (From _ARCD In m_RiskContact.RiskContactDetails Where _ARCD.RiskFactor.ID = m_PresumptiveRiskFactor.ID).SingleOrDefault()
            If prFRC IsNot Nothing Then
                ' The presumptive detail is removed only when at least one system factor was
                ' added and the application status is 1 or 4. Otherwise it stays alongside the
                ' others, and CheckPreSaveValidation reports the conflict.
                If listToBeAddedtoRCD.Count > 0 Then

                    If ((Application.ApplicationStatusID.Equals(1)) OrElse (m_Application.ApplicationStatusID.Equals(4))) Then
                        m_RiskContact.RiskContactDetails.Remove(prFRC)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adapter used by each parallel task. A Nothing result from the engine method is ignored
    ''' rather than added.
    ''' </summary>
    Private Sub AssignRiskFactorOnNonUiThread(ByVal passedMethod As Func(Of Individual, Boolean, IList(Of RiskFactor)), ByVal Individual As Individual, ByVal bool As Boolean)

        Dim iList = passedMethod.Invoke(Individual, bool)
        If iList IsNot Nothing Then
            AddToSysAssignedRiskFactorList(iList)
        End If

    End Sub

    Private Sub PostStatusMessage(ByVal msgTxt As String)
        Dim statusMsg As New StatusMessageEventArgs(msgTxt, StatusMessageTypeEnum.Informational)
        EventAggregatorService.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(statusMsg)
    End Sub

#End Region


    ''' <summary>
    ''' Each key is cleared before it is re-evaluated, so errors never pile up across saves. An
    ''' empty assigned list reports its error and skips the presumptive checks.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        'Presumptive Eligibility should not co-exist with other system assigned Risk Factors
        'ussually system assigns all the RFs for a new RC. So if a presumptive RF is already assigned then
        'present a warning (single time) that all the rest RFs will be purged.
        If Application.WICCategory.ID = WicCategory.Pregnant Then
            ClearValidationErrors("AssignRiskFactorListEmpty")
            ClearValidationErrors("PresumptiveRiskFactorAlongWithSystemRiskFactors")
            ClearValidationErrors("PresumptiveRiskFactorAlongWithCPARiskFactors")

            If Me.AssignedRiskContactDetailsList.Count < 1 Then
                AddValidationError("AssignRiskFactorListEmpty", _
                                   String.Format(StringTable.RiskContact.ValidationErrorMessages.AssignRiskFactorListEmpty), _
                                   MessageType.Erratum)
            End If

            If Me.AssignedRiskContactDetailsList.Count = 0 Then
                Exit Sub
            End If

            Dim RCD As RiskContactDetailVM = AssignedRiskContactDetailsList.Where(Function(_ARCD) _ARCD.RiskFactor.ID = m_PresumptiveRiskFactor.ID).SingleOrDefault()

            If RCD IsNot Nothing Then
                If AssignedRiskContactDetailsList.Count > 1 Then
                    ' The first flag is set by any entry that is not CPA-assigned, including
                    ' the presumptive one. The second is set by a CPA-assigned entry other
                    ' than the presumptive factor. Only one error is reported, the first flag
                    ' taking priority.
                    Dim IsMoreThanOneCPAAssigned As Boolean
                    Dim IsMoreThanOnePresumptiveAssigned As Boolean
                    For Each RiskDetailVM In AssignedRiskContactDetailsList
                        If RiskDetailVM.IsCPAAssigned = False Then
                            IsMoreThanOneCPAAssigned = True
                        Else
                            If RiskDetailVM.RiskFactor.ID <> m_PresumptiveRiskFactor.ID Then
                                IsMoreThanOnePresumptiveAssigned = True
                            End If
                        End If
                    Next
                    If IsMoreThanOneCPAAssigned = True Then
                        AddValidationError("PresumptiveRiskFactorAlongWithSystemRiskFactors", "Cannot Assign Presumptive Risk Factor 503 if system has assigned Risk Factor(s) to participant.", MessageType.Erratum)
                        Exit Sub
                    End If
                    If IsMoreThanOnePresumptiveAssigned = True Then
                        AddValidationError("PresumptiveRiskFactorAlongWithCPARiskFactors", "Cannot Save Other CPA assigned Risk Factor(s) along with Presumptive Risk Factor 503", MessageType.Erratum)
                        Exit Sub
                    End If
                End If
            End If
        Else
            ClearValidationErrors("AssignRiskFactorListEmpty")
            If Me.AssignedRiskContactDetailsList.Count < 1 Then
                AddValidationError("AssignRiskFactorListEmpty", _
                                   String.Format(StringTable.RiskContact.ValidationErrorMessages.AssignRiskFactorListEmpty), _
                                   MessageType.Erratum)
            End If

        End If


    End Sub

    Public Function Validate() As Boolean Implements ISavable.Validate
        CheckPreSaveValidation()
        MyBase.IsValidationErrorSummaryVisible = Not MyBase.IsValid
        Return MyBase.IsValid
    End Function

#Region "Save"

    ''' <summary>
    ''' Writes back only selected assigned details of types CPA, Override and Both: new ones
    ''' (ID 0) are added, and existing ones get their comment thread and override flag copied
    ''' onto the stored instance. System details reach the contact only through
    ''' ComputeSystemAssignedRiskFactors.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        If Me.Validate() Then

            'Foreach of the VMs for the assigned list. check each one and see if the 
            'assigned and the selected are true or not. if either one are true or false
            'add or change the vms to new state as the case might be.

            'Note:once the RCD. are saved to the contact . get them assigned to the application.
            'main Note while getting back the application on main load always get RC from the application
            'So that the reference is always latest


            For Each rdvm As RiskContactDetailVM In m_AssignedRiskContactDetailsList
                If rdvm.IsSelected = True Then
                    If rdvm.RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.CPA OrElse rdvm.RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.Override OrElse rdvm.RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.Both Then
                        If rdvm.RiskContactDetail.ID = 0 Then
                            m_RiskContact.AddRiskContactDetail(rdvm.RiskContactDetail)
                        Else
                            Dim rcdID = rdvm.RiskContactDetail.ID
                            Dim rcd As RiskContactDetail = m_RiskContact.RiskContactDetails.Where(Function(_RCD) _RCD.ID = rcdID).FirstOrDefault()
                            If rcd IsNot Nothing Then
                                rcd.CommentThreadID = rdvm.CommentThreadID
                                rcd.HasCPAOverridden = rdvm.RiskContactDetail.HasCPAOverridden

                            End If

                        End If

                        If rdvm.ThreadedCommentsVM.PageIsDirty = True Then
                            If rdvm.ThreadedCommentsVM.SaveCommentThread(False) = True Then
                                rdvm.RiskContactDetail.CommentThreadID = rdvm.ThreadedCommentsVM.CommentThreadID
                            End If
                        End If

                    End If 'End of if check on risk type CPA, Override and Both

                End If  ' End of if for selected 

            Next ' ends the foreach loop for the assigned list 

            ' Unselected available entries that were already stored (ID not 0) are removed
            ' from the contact.
            For Each rdvm As RiskContactDetailVM In m_AvailableRiskContactDetailsList
                If Not rdvm.IsSelected Then
                    If rdvm.RiskContactDetail.ID <> 0 Then
                        Dim offsetID = rdvm.RiskContactDetail.ID
                        Dim rcd As RiskContactDetail = m_RiskContact.RiskContactDetails.Where(Function(_RCD) _RCD.ID = offsetID).FirstOrDefault()
                        If rcd IsNot Nothing Then
                            m_RiskContact.RemoveRiskContactDetail(rcd)
                        End If
                    End If
                End If
            Next


            ' Order matters: scanned files are saved first, then the contact, then the
            ' application is updated with it. On failure a status message is posted and the
            ' exception propagates, so OnSave publishes no events.
            Try

                FileService.Current.SaveFiles(m_RiskContact.ScannedDocuments)

                m_RiskContact.SaveRiskContact()

                'The next line will call the saveapplication code to save the
                'Application object with the changes in the individual object.
                Dim rcdResult As Boolean = m_Application.AddOrUpdateRiskContact(m_RiskContact)

                If rcdResult = True Then
                    'update the audit of the applicatin so that the app is saved
                    'handled in the aggregate call.
                End If

                Me.PageIsDirty = False
                PostStatusMessage(StringTable.RiskContact.InformationalMessages.RiskContactSaveSuccess)
            Catch ex As Exception
                PostStatusMessage(StringTable.RiskContact.InformationalMessages.RiskContactSaveFaliure)
                Throw ex
            End Try

        End If

        ' True only when the page was valid and the save cleared the dirty flag. A validation
        ' failure returns False without writing anything.
        Return MyBase.IsValid And Me.PageIsDirty = False

    End Function

#End Region


End Class
