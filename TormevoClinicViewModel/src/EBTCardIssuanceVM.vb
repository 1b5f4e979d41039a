' Drives the screen for issuing, replacing, deactivating and PIN-unlocking EBT cards, either for
' the current individual's family or for a foster child on their own. Initialize loads the
' existing card issuances and deactivations from the food data service and wraps them in
' collections bound to the view. Outside foster mode it also builds the list of parent, guardian
' and caretaker members who can receive a card. Each command builds a request from the shared
' fields, sends it to the food data service, and passes the response to ShowEBTResponseFailure (a
' popup) or ShowEBTResponseSuccess (which reruns Initialize to reload everything). m_IsFoster, set
' in Initialize, decides at every step which individual and which caretaker data go into a
' request.
Option Strict On


Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Utilities
'Microsoft Prism  Imports
Imports mp = Microsoft.Practices
Imports Tormevo.Framework.Utility
Imports Tormevo.Framework.Exceptions
Imports Tormevo.Model
Imports Tormevo.Model.Extensions

Public Class EBTCardIssuanceVM
    Inherits ViewModelBase

#Region "Member Variables and Properties"

    ''' <summary>
    ''' Parent/guardian/caretaker entries offered as card recipients. Only PopulateMembers fills it,
    ''' and only the non-foster path of Initialize calls PopulateMembers, so in foster mode it stays
    ''' empty.
    ''' </summary>
    Private m_ApplicableMembersList As New ObservableCollection(Of IDCardMemberVM)


    Private m_CardIssuance As CardIssuance
    Private m_CardDeactivation As CardDeactivation
    Private m_DeactivateReason As Lookup.DeactivateReason
    Private m_Family As Tormevo.Model.Family
    Private m_ClinicID As Integer
    Private m_Application As Model.Application
    Private m_Name As String
    Private m_CardNumber As String
    Private m_SelectedCardHolder As CardIssuanceVM
    Private m_SelectedParentGuardian As ParentGuardianCareTaker
    Private m_FamilyID As Integer
    Private m_EBTDeactivationVM As EBTDeactivationVM
    Private m_EBTCardIssuanceVMList As ObservableCollection(Of CardIssuanceVM)
    Private m_EBTCardDeactivationVMList As ObservableCollection(Of CardDeactivationVM)
    ''' <summary>
    ''' PopulateMembers also uses this field as scratch space while it builds each entry, then sets
    ''' SelectedMember to Nothing. In the non-foster path, CreateEBAUpdateRequest and
    ''' CreateEBTCardIssuanceRequest dereference it, so OnSave validates it before either runs.
    ''' </summary>
    Private m_SelectedMember As New IDCardMemberVM
    Protected m_Individual As Model.Individual
    ''' <summary>
    ''' Declared Shared, so every instance of this class sees the lists loaded by the most recent
    ''' Initialize call. PopulateMembers reads this one to decide which members already hold a card.
    ''' </summary>
    Private Shared m_CardIssuanceList As IList(Of CardIssuance)
    Private Shared m_CardDeactivationList As IList(Of CardDeactivation)
    Private m_DoAllMemebersHaveCard As Boolean = False
    Private m_FosterIndividual As Individual
    Private m_IsFoster As Boolean = False
    Private m_VisiableFoster As Boolean = False
    Private m_FosterIndividualName As String
    Private m_ReplaceEBTCardControlVM As ReplaceEBTCardControl
    Private m_ResponseMessagePopup As EBTResponseMessagePopup

    ''' <summary>
    ''' Returns a freshness label. When EBT is enabled for the clinic and the proxy service is
    ''' online, it uses the current time. Otherwise it uses the end time of the FSDeltaCards
    ''' batch-process log. It returns Nothing when there is no such log or the log has no end time.
    ''' </summary>
    Public ReadOnly Property DataAccurateOf As String
        Get
            Dim _isTransactional As Boolean? = Model.Clinic.Current.IsEBTEnabled
            ' Being offline forces the non-transactional branch even when the clinic has EBT
            ' enabled. If IsEBTEnabled is Nothing, the comparison below gives Nothing, which the
            ' If treats as False.
            _isTransactional = If(ProxyService.DisconnectedParameters.Online, _isTransactional, False)
            If (_isTransactional = True) Then
                Return "Data accurate as of " & TormevoDateTime.ToString()
            Else
                Dim _listOfLogs As IList(Of Model.BatchProcessLog) = BatchProcessGroupFactory.GetOverviewBatchProcessLogs()
                If _listOfLogs IsNot Nothing AndAlso _listOfLogs.Count > 0 Then
                    ' Takes the first log whose BatchProcessID equals the FSDeltaCards enum value.
                    ' Any other batch logs in the list are ignored.
                    Dim _overviewBatchProcessLog As Model.BatchProcessLog = _listOfLogs.Where(Function(_log) (_log.BatchProcessID = CType(Model.Enums.BatchProcess.FSDeltaCards, Integer))).FirstOrDefault()
                    If _overviewBatchProcessLog IsNot Nothing AndAlso _overviewBatchProcessLog.ProcessEndDateTime.HasValue Then
                        Return "Data accurate as of " & _overviewBatchProcessLog.ProcessEndDateTime.Value.ToString()
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

    Public Property EBTDeactivationVM() As EBTDeactivationVM
        Get
            Return m_EBTDeactivationVM
        End Get
        Set(ByVal value As EBTDeactivationVM)
            m_EBTDeactivationVM = value
            RaisePropertyChanged("EBTDeactivationVM")
        End Set
    End Property

    Public Property CardNumber() As String
        Get
            Return m_CardNumber
        End Get
        Set(value As String)
            ' Only a real change marks the page dirty. VB's String <> treats Nothing and "" as
            ' equal, so switching between them does not dirty the page. The setter clears the
            ' CardNumber validation errors on every assignment, so an old error disappears as soon
            ' as the value is edited.
            If m_CardNumber <> value Then
                PageIsDirty = True
            End If
            m_CardNumber = value
            RaisePropertyChanged("CardNumber")
            ClearValidationErrors("CardNumber")
        End Set
    End Property


    ''' <summary>
    ''' Validate requires the card number to have exactly this length, so the view's input limit and
    ''' the validation rule agree.
    ''' </summary>
    Public ReadOnly Property CardNumberMaxLength() As Integer
        Get
            Return SystemConfiguration.Current.EbtCardNumberLength
        End Get
    End Property

    Public Property EBTCardDeactivationVMList() As ObservableCollection(Of CardDeactivationVM)
        Get
            Return m_EBTCardDeactivationVMList
        End Get
        Set(ByVal value As ObservableCollection(Of CardDeactivationVM))
            m_EBTCardDeactivationVMList = value
            RaisePropertyChanged("EBTCardDeactivationVMList")
        End Set
    End Property

    Public Property EBTCardIssuanceVMList() As ObservableCollection(Of CardIssuanceVM)
        Get
            Return m_EBTCardIssuanceVMList
        End Get
        Set(ByVal value As ObservableCollection(Of CardIssuanceVM))
            m_EBTCardIssuanceVMList = value
            RaisePropertyChanged("EBTCardIssuanceVMList")
        End Set
    End Property

    Public Property SelectedCardHolder() As CardIssuanceVM
        Get
            Return m_SelectedCardHolder
        End Get
        Set(ByVal value As CardIssuanceVM)
            m_SelectedCardHolder = value
            RaisePropertyChanged("SelectedCardHolder")
        End Set
    End Property

    Public Property ApplicableMembersList() As ObservableCollection(Of IDCardMemberVM)
        Get
            Return m_ApplicableMembersList
        End Get
        Set(ByVal value As ObservableCollection(Of IDCardMemberVM))
            m_ApplicableMembersList = value
            RaisePropertyChanged("ApplicableMembersList")
        End Set
    End Property

    Public Property SelectedMember() As IDCardMemberVM
        Get
            Return m_SelectedMember
        End Get
        Set(ByVal value As IDCardMemberVM)
            ' Unlike CardNumber, this setter marks the page dirty unconditionally, even when it is
            ' set to Nothing. That is why the code that resets selections afterwards sets
            ' PageIsDirty back to False.
            PageIsDirty = True
            m_SelectedMember = value
            RaisePropertyChanged("SelectedMember")
            ClearValidationErrors("SelectedMember")
        End Set
    End Property

    Public ReadOnly Property IsFoster() As Boolean
        Get
            Return m_IsFoster
        End Get
    End Property

    Public ReadOnly Property FosterIndividualName() As String
        Get
            Return m_FosterIndividualName
        End Get
    End Property

    Public Property ReplaceEBTCardControlVM() As ReplaceEBTCardControl
        Get
            Return m_ReplaceEBTCardControlVM
        End Get
        Set(ByVal value As ReplaceEBTCardControl)
            m_ReplaceEBTCardControlVM = value
            RaisePropertyChanged("ReplaceEBTCardControlVM")
        End Set
    End Property

    ''' <summary>
    ''' The reason list comes from ConfigurationVM and is not cached here.
    ''' </summary>
    Public ReadOnly Property DeactivateReason() As IList(Of Lookup.DeactivateReason)
        Get
            Return ConfigurationVM.DeactivateReason
        End Get
    End Property

    ''' <summary>
    ''' Shows the unlock-PIN action unless system configuration suppresses it. UnlockPinCommand
    ''' itself does not check this flag.
    ''' </summary>
    Public ReadOnly Property IsUnlockPINVisible() As Boolean
        Get
            Return Not SystemConfiguration.Current.SuppressEBTUnlockPIN()
        End Get
    End Property

    Public Property ResponseMessagePopup() As EBTResponseMessagePopup
        Get
            Return m_ResponseMessagePopup
        End Get
        Set
            ' The reference comparison avoids a redundant notification. ShowEBTResponseFailure
            ' always creates a new popup, so in practice each failure raises the change.
            If Not Object.ReferenceEquals(m_ResponseMessagePopup, Value) Then
                m_ResponseMessagePopup = Value
                RaisePropertyChanged("ResponseMessagePopup")
            End If
        End Set
    End Property

#End Region

    Public Sub New()

        ' Precondition: the navigation manager's current individual must have a Family, because
        ' Initialize reads Family.ID and Family.ClinicID straight away.
        Initialize(ParticipantServicesNavigationManager.Current.CurrentIndividual)
        'Assign Help Key
        HelpLink = Help.Issue_EBT_Card
        ' Set after Initialize, which does not use it. The command handlers, CanIssueCard and the
        ' popups that are handed this instance use it later.
        Me.MessageBoxVM = New MessageBoxVM
        ' Initialize goes through setters that mark the page dirty, so an untouched page is reset.
        PageIsDirty = False

    End Sub

    Private Sub Initialize(ByVal Individual As Model.Individual)

        m_Family = New Model.Family
        m_Family = Individual.Family
        ' The family's ID and clinic are read here, before any null check on m_Family, so a
        ' family-less individual fails at this point.
        m_FamilyID = m_Family.ID
        m_ClinicID = m_Family.ClinicID

        m_Individual = Individual
        ' Reads the navigation manager's current individual, not the Individual argument. Because
        ' AndAlso short-circuits, the DirectCast to Child only runs when IsChild is True.
        m_IsFoster = ParticipantServicesNavigationManager.Current.CurrentIndividual.IsChild AndAlso DirectCast(ParticipantServicesNavigationManager.Current.CurrentIndividual, Model.Child).IsFosterChild
        If m_IsFoster = True Then
            m_FosterIndividual = Individual
            m_FosterIndividualName = m_FosterIndividual.FullName
            m_CardIssuance = New CardIssuance
            m_CardDeactivation = New CardDeactivation
            ' GetEBTCardIssuanceFilter reads m_FosterIndividual, so that field must be assigned,
            ' as it is just above, before this call.
            Dim _cardIssuances = Model.DataServicesFactory.GetFoodDataService().GetCardIssuances(GetEBTCardIssuanceFilter())
            ' The identity Select copies the deactivations into a new list.
            m_CardDeactivationList = _cardIssuances.CardDeactivations.Select(Function(cd) cd).ToList()

            ' Each element of CardIssuances is a tuple, and only Item2, the CardIssuance itself,
            ' is kept.
            m_CardIssuanceList = _cardIssuances.CardIssuances.Select(Function(ci) ci.Item2).ToList()

            ' EBTCardIssuanceVMList
            ' Collection bound to view.
            m_EBTCardIssuanceVMList = New ObservableCollection(Of CardIssuanceVM)

            For Each _CardIssuance In m_CardIssuanceList
                m_EBTCardIssuanceVMList.Add(New CardIssuanceVM(_CardIssuance))
            Next

            ' EBTCardDeactivationVMList
            ' Collection bound to view.
            m_EBTCardDeactivationVMList = New ObservableCollection(Of CardDeactivationVM)

            For Each _CardDeactivation In m_CardDeactivationList
                m_EBTCardDeactivationVMList.Add(New CardDeactivationVM(_CardDeactivation))
            Next
        Else
            ' The non-foster load mirrors the foster one, except that the filter covers the whole
            ' family.
            If m_Family IsNot Nothing Then

                m_CardIssuance = New CardIssuance
                m_CardDeactivation = New CardDeactivation
                Dim _cardIssuances = Model.DataServicesFactory.GetFoodDataService().GetCardIssuances(GetEBTCardIssuanceFilter())
                m_CardDeactivationList = _cardIssuances.CardDeactivations.Select(Function(cd) cd).ToList()

                m_CardIssuanceList = _cardIssuances.CardIssuances.Select(Function(ci) ci.Item2).ToList()

                ' EBTCardIssuanceVMList
                ' Collection bound to view.
                m_EBTCardIssuanceVMList = New ObservableCollection(Of CardIssuanceVM)

                For Each _CardIssuance In m_CardIssuanceList
                    m_EBTCardIssuanceVMList.Add(New CardIssuanceVM(_CardIssuance))
                Next

                ' EBTCardDeactivationVMList
                ' Collection bound to view.
                m_EBTCardDeactivationVMList = New ObservableCollection(Of CardDeactivationVM)

                For Each _CardDeactivation In m_CardDeactivationList
                    m_EBTCardDeactivationVMList.Add(New CardDeactivationVM(_CardDeactivation))
                Next
            End If
            ' PopulateMembers reads m_CardIssuanceList and m_Individual.Family, so it must run
            ' after the lists above are loaded.
            PopulateMembers()
        End If

        ' The collections were assigned to fields directly, bypassing their property setters, so
        ' the view is notified explicitly here.
        RaisePropertyChanged("EBTCardIssuanceVMList")
        RaisePropertyChanged("EBTCardDeactivationVMList")
        RaisePropertyChanged("IsFoster")
        ' These resets go through setters that mark the page dirty. The constructor and
        ' ShowEBTResponseSuccess therefore clear PageIsDirty after calling Initialize.
        SelectedMember = Nothing
        CardNumber = Nothing
    End Sub

#Region "Set up Get Card Issuances"
    ''' <summary>
    ''' A foster child is queried on their own; otherwise the whole family is queried. Both calls
    ''' pass the same two True flags.
    ''' </summary>
    Private Function GetEBTCardIssuanceFilter() As EBTCardIssuanceFilter
        If m_IsFoster Then
            Return New EBTCardIssuanceFilter(m_FosterIndividual, True, True)
        Else
            Return New EBTCardIssuanceFilter(m_Family, True, True)
        End If

    End Function


#End Region


#Region "Card Holders"



#End Region

#Region "Button Commands"

#Region "New Card"


#End Region

#Region "Save"

    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built on every read. CanExecute checks only the
            ' EBTCardReplacement update permission; unlike deactivate and replace, it does not
            ' consult PageIsReadOnly.
            Return New RelayCommand(AddressOf OnSave, Function() SecurityManager.HasUpdateAccess(Model.Enums.Permission.EBTCardReplacement_Allow_Update, True))
        End Get
    End Property

    ''' <summary>
    ''' In foster mode the foster child is sent with no caretaker or proxy. Otherwise the chosen
    ''' member's caretaker and proxy are sent, which requires SelectedMember to be set.
    ''' </summary>
    Private Function CreateEBAUpdateRequest() As EBTUpdateEBARequest
        If (m_IsFoster = True) Then
            Return New EBTUpdateEBARequest(Model.Clinic.Current,
                                           m_Family,
                                           m_FosterIndividual,
                                           Nothing,
                                           Nothing)
        Else
            Return New EBTUpdateEBARequest(Model.Clinic.Current,
                                           m_Family,
                                           m_Individual,
                                           m_SelectedMember.ParentGuardianCareTaker,
                                           m_SelectedMember.Proxy)
        End If
    End Function

    ''' <summary>
    ''' Sends no caretaker or proxy in either mode. OnSetEBAToParentGuardian1 takes this request and
    ''' fills in the household status before sending it.
    ''' </summary>
    Private Function CreateDefaultEBARequest() As EBTUpdateEBARequest
        If (m_IsFoster = True) Then
            Return New EBTUpdateEBARequest(Model.Clinic.Current,
                                           m_Family,
                                           m_FosterIndividual,
                                           Nothing,
                                           Nothing)
        Else
            Return New EBTUpdateEBARequest(Model.Clinic.Current,
                                           m_Family,
                                           m_Individual,
                                           Nothing,
                                           Nothing)
        End If
    End Function

    ''' <summary>
    ''' With UseExistingCard False, the number typed on this page is used. With True (the
    ''' replacement fallback), the replacement popup's NewCardNumber is used, and the holder details
    ''' come from the selected card's issuance.
    ''' </summary>
    Private Function CreateEBTCardIssuanceRequest(Optional UseExistingCard As Boolean = False) As EBTCardIssuanceRequest
        If UseExistingCard = False Then
            If (m_IsFoster = True) Then
                Return New EBTCardIssuanceRequest(m_CardNumber, Model.Clinic.Current, m_Family, m_FosterIndividual, Nothing, Nothing)
            Else
                Return New EBTCardIssuanceRequest(m_CardNumber, Model.Clinic.Current, m_Family, m_Individual, m_SelectedMember.ParentGuardianCareTaker, m_SelectedMember.Proxy)
            End If
        Else
            If (m_IsFoster = True) Then
                Return New EBTCardIssuanceRequest(Me.ReplaceEBTCardControlVM.NewCardNumber, Model.Clinic.Current, m_Family, m_FosterIndividual, Nothing, Nothing)
            Else
                ' ParentGuardianCareTakerID.Value throws if the selected issuance has no caretaker
                ' ID, so this path needs a card that was issued to a caretaker.
                Return New EBTCardIssuanceRequest(Me.ReplaceEBTCardControlVM.NewCardNumber, Model.Clinic.Current, m_Family, Family.GetIndividual(Me.SelectedCardHolder.CardIssuance.ParentGuardianCareTakerID.Value), Me.SelectedCardHolder.CardIssuance.ParentGuardianCareTaker, Me.SelectedCardHolder.CardIssuance.Proxy)
            End If
        End If
    End Function

    Private Function CreateEBTUpdateCardStatusRequestForDeactivation() As EBTUpdateCardStatusRequest
        ' The deactivate reason ID is narrowed to Short, so reason IDs must fit in the range
        ' -32768 to 32767.
        Return New EBTUpdateCardStatusRequest(Me.EBTDeactivationVM.CardNumber, Model.Clinic.Current, Me.EBTDeactivationVM.CardIssuance.ID, CType(Me.EBTDeactivationVM.DeactivateReason.DeactivateReasonModel.ID, Short))
    End Function

    Private Function CreateEBTCardReplacementRequest() As EBTCardReplacementRequest
        Dim _cardNumber As String = Me.ReplaceEBTCardControlVM.OldCardNumber
        Dim _newcardNumber As String = Me.ReplaceEBTCardControlVM.NewCardNumber
        Dim _cardIssuanceID As Integer = Me.ReplaceEBTCardControlVM.CardIssuanceVM.CardIssuance.ID
        Dim _deactivateReason As Short = CType(Me.ReplaceEBTCardControlVM.SelectedDeactivateReason.DeactivateReasonModel.ID, Short)

        ' A foster replacement names the foster child. A family replacement passes no individual
        ' and reuses the caretaker and proxy recorded on the card being replaced.
        If (m_IsFoster = True) Then
            Return New EBTCardReplacementRequest(_cardNumber, _newcardNumber, Model.Clinic.Current, m_Family, m_FosterIndividual, Nothing, Nothing, _cardIssuanceID, _deactivateReason)
        Else
            Dim _parentGuardianCareTaker As ParentGuardianCareTaker = Me.ReplaceEBTCardControlVM.CardIssuanceVM.CardIssuance.ParentGuardianCareTaker
            Dim _proxy As Proxy = Me.ReplaceEBTCardControlVM.CardIssuanceVM.CardIssuance.Proxy
            Return New EBTCardReplacementRequest(_cardNumber, _newcardNumber, Model.Clinic.Current, m_Family, Nothing, _parentGuardianCareTaker, _proxy, _cardIssuanceID, _deactivateReason)
        End If
    End Function

    Private Function CreateEBTUnlockPINRequest() As EBTUnlockPINRequest
        Dim _cardNumber As String = Me.SelectedCardHolder.CardNumber
        Dim _cardIssuanceID As Integer = Me.SelectedCardHolder.CardIssuance.ID

        ' Only foster mode names an individual. A family unlock identifies the card by its number
        ' and issuance ID.
        If (m_IsFoster = True) Then
            Return New EBTUnlockPINRequest(_cardNumber, Model.Clinic.Current, m_Family, m_FosterIndividual, _cardIssuanceID)
        Else
            Return New EBTUnlockPINRequest(_cardNumber, Model.Clinic.Current, m_Family, Nothing, _cardIssuanceID)
        End If
    End Function

    ''' <summary>
    ''' A new popup is created for each failure. When cancelAction is given, cancelling the popup
    ''' runs it, which lets deactivation and replacement reopen their own dialog. ShowPopup is set
    ''' last, so the handler is attached before the popup appears.
    ''' </summary>
    Private Sub ShowEBTResponseFailure(ByVal request As Object, ByVal response As EBTResponseMessage, Optional ByVal cancelAction As System.Action = Nothing)
        Me.ResponseMessagePopup = New EBTResponseMessagePopup(request, response)
        If (Not cancelAction Is Nothing) Then
            AddHandler Me.ResponseMessagePopup.PopupCancelled, Sub() cancelAction()
        End If
        Me.ResponseMessagePopup.ShowPopup = True
    End Sub

    ''' <summary>
    ''' Reruns Initialize with the same individual to reload the card lists from the service and
    ''' clears the entry fields. PageIsDirty is reset last because those setters mark it dirty.
    ''' </summary>
    Private Sub ShowEBTResponseSuccess(ByVal statusMessage As String)
        Me.Initialize(m_Individual)
        Me.SelectedMember = Nothing
        Me.CardNumber = Nothing
        PostStatusMessage(statusMessage)
        Me.PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Issues a first card only. It validates the input, then creates or updates the EBA, and
    ''' issues the card only if that step succeeds. If issuance fails for a non-foster member other
    ''' than ParentGuardian1, it reverts the EBA in the background.
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)

        ' Example: if the family already has one card issuance, Count is 1, so the message box
        ' appears and nothing is sent to the service.
        If Not (EBTCardIssuanceVMList.Count > 0) Then
            Validate(StringTable.PropertyNames.CardNumber)
            If Not m_IsFoster Then
                Validate(StringTable.PropertyNames.SelectedMember)
            End If
            ' IsValid reflects the errors added by Validate. CanIssueCard shows its own message
            ' box and returns False when certification is missing.
            If IsValid AndAlso CanIssueCard() Then
                IsValidationErrorSummaryVisible = False
                Dim _eBTUpdateEBARequest = CreateEBAUpdateRequest()
                Dim _responseMessage As EBTResponseMessage = Model.DataServicesFactory.GetFoodDataService().CreateOrUpdateEBA(_eBTUpdateEBARequest)
                ' If the EBA step fails, its failure popup appears and no card issuance is
                ' attempted.
                If (EBTResponseMessage.IsFailure(_responseMessage)) Then
                    Me.ShowEBTResponseFailure(_eBTUpdateEBARequest, _responseMessage)
                Else
                    Dim _eBTCardIssuanceRequest = Me.CreateEBTCardIssuanceRequest()
                    _responseMessage = Model.DataServicesFactory.GetFoodDataService().IssueEBTCard(_eBTCardIssuanceRequest)
                    If (EBTResponseMessage.IsFailure(_responseMessage)) Then
                        ' Example: ParentGuardian1ID is 10 and the chosen member's caretaker ID is
                        ' 12. Because 10 <> 12, the revert task starts. If the member had been
                        ' ParentGuardian1 (ID 10), no revert would run. A member with no caretaker
                        ' also triggers it.
                        If (Not m_IsFoster AndAlso (m_SelectedMember.ParentGuardianCareTaker Is Nothing OrElse m_Family.ParentGuardian1ID <> m_SelectedMember.ParentGuardianCareTaker.ID)) Then
                            'Issue Card fails...need to put HHS to ParentGuardian1
                            Me.StartAsynchronousTasks(New System.Action() {Sub() OnSetEBAToParentGuardian1()})
                        End If
                        Me.ShowEBTResponseFailure(_eBTCardIssuanceRequest, _responseMessage)
                    Else
                        Me.ShowEBTResponseSuccess(StringTable.EBTCardIssuance.ValidationErrorMessages.EBTCardIssued)
                    End If
                End If

            Else

                ' When the input is valid but CanIssueCard refused, the summary stays hidden and
                ' only CanIssueCard's message box is shown.
                IsValidationErrorSummaryVisible = Not IsValid

            End If

        Else
            ShowMessageBox(StringTable.EBTCardIssuance.ValidationErrorMessages.CannotIssueAnotherEBTCard, "Cannot Issue Another EBT Card", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, Nothing, False, False)

        End If

    End Sub

#End Region

#Region "Cancel"

    Public ReadOnly Property CancelCommand() As System.Windows.Input.ICommand
        Get
            ' Always enabled. Navigation happens without any check of PageIsDirty.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' navigate back
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

    ''' <summary>
    ''' Resets the EBA with no caretaker or proxy, setting the household status from certification.
    ''' It runs as an asynchronous task after a failed issue or after the last card is deactivated.
    ''' The service response is not examined.
    ''' </summary>
    Private Sub OnSetEBAToParentGuardian1()
        Dim _updateEBARequest = Me.CreateDefaultEBARequest()
        If (m_IsFoster = True) Then
            _updateEBARequest.HouseholdStatusID = If(m_FosterIndividual.IsCertified = True, Model.Enums.HouseholdStatus.CERTIFIED, Model.Enums.HouseholdStatus.NON_CERTIFIED)
        Else
            ' Example: the living members are a certified foster child and two uncertified adults.
            ' Foster children are excluded, so the status becomes NON_CERTIFIED.
            _updateEBARequest.HouseholdStatusID = If((From i In m_Family.LivingIndividuals Where Not i.IsFosterChild AndAlso i.IsCertified).Any(), Model.Enums.HouseholdStatus.CERTIFIED, Model.Enums.HouseholdStatus.NON_CERTIFIED)
        End If
        Model.DataServicesFactory.GetFoodDataService().CreateOrUpdateEBA(_updateEBARequest)
    End Sub

#Region "Deactivate"

    Public ReadOnly Property DeactivationPopupCommand() As System.Windows.Input.ICommand
        Get
            ' Needs the deactivation update permission and a page that is not read-only.
            Return New RelayCommand(AddressOf OnDeactivationPopup, Function() SecurityManager.HasUpdateAccess(Model.Enums.Permission.EBTCardDeactiavtion_Allow_Update, True) AndAlso Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Handles the deactivation popup's OK event. A success response and error code 1401 are both
    ''' treated as success. On real failure, the dialog closes and is reopened if the error popup is
    ''' cancelled. Inventory exceptions add their message to the status text; any other exception
    ''' posts a generic failure message.
    ''' </summary>
    Private Sub OnDeactivation()
        If (IsValid = True) Then
            IsValidationErrorSummaryVisible = False
        End If

        If (IsValid = True) Then
            Try
                Dim _request = Me.CreateEBTUpdateCardStatusRequestForDeactivation
                Dim _responseMessage As EBTResponseMessage = Model.DataServicesFactory.GetFoodDataService().UpdateEBTCardStatus(_request)
                ' The dialog is closed before branching, so the failure popup appears on its own,
                ' and its cancel action restores the dialog.
                Me.EBTDeactivationVM.IsCustomContentOpen = False
                If (EBTResponseMessage.IsFailure(_responseMessage) AndAlso _responseMessage.ErrorCode <> "1401") Then
                    Me.ShowEBTResponseFailure(_request, _responseMessage, Sub() Me.EBTDeactivationVM.IsCustomContentOpen = True)
                Else
                    Dim _cardCountBefore As Integer = If(Me.EBTCardIssuanceVMList Is Nothing, 0, Me.EBTCardIssuanceVMList.Count)
                    Me.ShowEBTResponseSuccess(StringTable.EBTCardDeactivation.InformationalMessages.CardDeactivated)
                    ' The count is read before ShowEBTResponseSuccess rebuilds
                    ' EBTCardIssuanceVMList through Initialize. It therefore reflects the list as
                    ' it was before deactivation, not the reloaded list.
                    If (_cardCountBefore = 1) Then
                        ' Example: with one card before deactivation, the family has none left and
                        ' the EBA is reset. With two cards, nothing is reset.
                        Me.StartAsynchronousTasks(New System.Action() {Sub() OnSetEBAToParentGuardian1()})
                    End If
                End If
            Catch ex As InsufficientOnHandInventoryException
                PostStatusMessage(StringTable.EBTCardDeactivation.InformationalMessages.EBTCardDeactivationFailedReason + ex.Message)
            Catch ex As Exception
                PostStatusMessage(StringTable.EBTCardDeactivation.InformationalMessages.DeactivationFailed)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Does nothing without a selected card. Each opening creates a new deactivation view model for
    ''' that card's issuance and wires its OK event to OnDeactivation.
    ''' </summary>
    Private Sub OnDeactivationPopup(ByVal param As Object)
        If Me.SelectedCardHolder Is Nothing Then Return
        ClearAllValidationErrors()

        Me.EBTDeactivationVM = New EBTDeactivationVM(Me.SelectedCardHolder.CardIssuance)
        Me.EBTDeactivationVM.AppPermissionCode = CType(Model.Enums.Permission.EBTCardDeactiavtion_Allow_Update, Integer)
        Me.EBTDeactivationVM.IsCustomContentOpen = True
        ' Shares the page's message box, so messages from the popup appear in the same place.
        Me.EBTDeactivationVM.MessageBoxVM = Me.MessageBoxVM
        AddHandler Me.EBTDeactivationVM.OKCommand, AddressOf OnDeactivation

    End Sub

#End Region

#Region "Replace EBT Card"

    Public ReadOnly Property ReplaceCardCommand() As System.Windows.Input.ICommand
        Get
            ' Uses the same permission as SaveCommand, and additionally requires a page that is
            ' not read-only.
            Return New RelayCommand(AddressOf OnReplace, Function() SecurityManager.HasUpdateAccess(Model.Enums.Permission.EBTCardReplacement_Allow_Update, True) AndAlso Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' CanReplaceCard applies the certification rule with replacement wording. In non-foster mode
    ''' m_FosterIndividual is Nothing and is passed as it stands, together with IsFoster.
    ''' </summary>
    Private Sub OnReplace(ByVal e As Object)
        'Create from models
        If CanReplaceCard() Then
            Me.ReplaceEBTCardControlVM = New ReplaceEBTCardControl(SelectedCardHolder, Me.m_Family.ID, Me.m_FosterIndividual, IsFoster)
            ReplaceEBTCardControlVM.AppPermissionCode = CType(Model.Enums.Permission.EBTCardReplacement_Allow_Update, Integer)
            ReplaceEBTCardControlVM.MessageBoxVM = Me.MessageBoxVM
            ReplaceEBTCardControlVM.ShowPopup = True
            AddHandler Me.ReplaceEBTCardControlVM.SaveButtonPressed, AddressOf OnReplaceCardSave
        End If
    End Sub

    ''' <summary>
    ''' Sends the replacement. If the response carries error code 1401, it deactivates the old card
    ''' locally and issues the popup's new number as a fresh issuance, and that issue response
    ''' decides the outcome. A failure popup still shows the replacement request.
    ''' </summary>
    Private Sub OnReplaceCardSave()
        If Not Me.ReplaceEBTCardControlVM Is Nothing Then
            Try
                Dim _eBTCardReplacementRequest = Me.CreateEBTCardReplacementRequest()
                Dim _responseMessage As EBTResponseMessage = Model.DataServicesFactory.GetFoodDataService().ReplaceEBTCard(_eBTCardReplacementRequest)
                If (_responseMessage.ErrorCode = "1401") Then
                    Dim _cardNumber As String = Me.ReplaceEBTCardControlVM.OldCardNumber
                    Dim _deactivateReason As Integer = Me.ReplaceEBTCardControlVM.SelectedDeactivateReason.ID

                    Dim _eBTUpdateCardStatusRequest As New EBTUpdateCardStatusRequest(_cardNumber, Model.Clinic.Current, Me.SelectedCardHolder.CardIssuance.ID, CType(_deactivateReason, Short))
                    Dim _responseCode As Integer = Model.DataServicesFactory.GetFoodDataService().DeactivateEBTCardLocalOnly(_eBTUpdateCardStatusRequest)
                    ' UseExistingCard True takes the new number from the replacement popup and the
                    ' holder from SelectedCardHolder's issuance. This runs whatever value
                    ' _responseCode holds.
                    Dim _eBTCardIssuanceRequest = Me.CreateEBTCardIssuanceRequest(True)
                    _responseMessage = Model.DataServicesFactory.GetFoodDataService().IssueEBTCard(_eBTCardIssuanceRequest)
                End If

                ' The popup is hidden before the result is shown. The failure path's cancel action
                ' makes it visible again, keeping the user's input.
                Me.ReplaceEBTCardControlVM.ShowPopup = False
                If (EBTResponseMessage.IsFailure(_responseMessage)) Then
                    Me.ShowEBTResponseFailure(_eBTCardReplacementRequest, _responseMessage, Sub() Me.ReplaceEBTCardControlVM.ShowPopup = True)
                Else
                    Me.ShowEBTResponseSuccess(StringTable.EBTCardReplace.InformationalMessages.EBTCardReplaced)
                End If
            Catch ex As InsufficientOnHandInventoryException
                PostStatusMessage(StringTable.EBTCardDeactivation.InformationalMessages.EBTCardDeactivationFailedReason + ex.Message)
            Catch ex As Exception
                PostStatusMessage(StringTable.EBTCardReplace.InformationalMessages.ReplacementFailed)
            End Try
        End If
    End Sub
#End Region

#Region "Unlock PIN"

    Public ReadOnly Property UnlockPinCommand() As System.Windows.Input.ICommand
        Get
            ' Only requires a page that is not read-only; no permission is checked. Whether the
            ' action is shown is governed by IsUnlockPINVisible.
            Return New RelayCommand(AddressOf OnUnlockPin, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Does nothing without a selected card. A service failure opens the response popup, and any
    ''' exception posts a generic failure status.
    ''' </summary>
    Private Sub OnUnlockPin(ByVal e As Object)

        If (Not Me.SelectedCardHolder Is Nothing) Then
            Try
                Dim _eBTUnlockPINRequest = Me.CreateEBTUnlockPINRequest()
                Dim _responseMessage As EBTResponseMessage = Model.DataServicesFactory.GetFoodDataService().UnlockEBTCardPIN(_eBTUnlockPINRequest)
                If (EBTResponseMessage.IsFailure(_responseMessage)) Then
                    Me.ShowEBTResponseFailure(_eBTUnlockPINRequest, _responseMessage)
                Else
                    PostStatusMessage(StringTable.EBTCardIssuance.InformationalMessages.UnlockPINSuccess)
                End If

            Catch ex As Exception
                PostStatusMessage(StringTable.EBTCardIssuance.InformationalMessages.UnloclPINFailed)
            End Try
        End If
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Adds up to three entries (ParentGuardian1, ParentGuardian2, CareTaker) for whichever of them
    ''' exist. Each entry is enabled only if no loaded card issuance belongs to that person; entries
    ''' that already have a card are listed but disabled. _returnValue is never assigned, so the
    ''' function returns False.
    ''' </summary>
    Public Function PopulateMembers() As Boolean
        ApplicableMembersList.Clear()
        Dim _returnValue As Boolean
        Dim _activeEBTCards As New List(Of CardIssuance)

        If m_Individual.Family.ParentGuardian1 IsNot Nothing Then
            m_SelectedMember = New IDCardMemberVM
            m_SelectedMember.IsEnabled = False

            Dim _cardIssuancefromParentGrandian1 As IList(Of CardIssuance) = New List(Of CardIssuance)
            ' Keeps only issuances that carry a caretaker ID before the query below compares
            ' ParentGuardianCareTaker.ID.
            For Each cardIssue As CardIssuance In m_CardIssuanceList
                If cardIssue.ParentGuardianCareTakerID IsNot Nothing Then
                    _cardIssuancefromParentGrandian1.Add(cardIssue)
                End If
            Next

            _activeEBTCards = (From _Item As CardIssuance In _cardIssuancefromParentGrandian1
                               Where _Item.ParentGuardianCareTaker.ID = m_Individual.Family.ParentGuardian1.ID).ToList()

            ' Example: the issuances belong to caretakers 10 and 12, and ParentGuardian1 is 10.
            ' There is one match, so this entry stays disabled. A ParentGuardian2 with ID 11 has
            ' no match and is enabled.
            If _activeEBTCards.Count = 0 Then
                m_SelectedMember.IsEnabled = True
            End If
            ' The display text is the first name, the last name and a role suffix.
            ' CreateEBAUpdateRequest sends the ParentGuardianCareTaker assigned below.
            m_SelectedMember.Content = m_Individual.Family.ParentGuardian1.FirstName + " " + m_Individual.Family.ParentGuardian1.LastName & " (Parent/Guardian1)"
            m_SelectedMember.ParentGuardianCareTaker = m_Individual.Family.ParentGuardian1
            ApplicableMembersList.Add(m_SelectedMember)
        End If

        If m_Individual.Family.ParentGuardian2 IsNot Nothing Then
            m_SelectedMember = New IDCardMemberVM
            m_SelectedMember.IsEnabled = False

            Dim _cardIssuancefromParentGrandian2 As IList(Of CardIssuance) = New List(Of CardIssuance)
            For Each cardIssue As CardIssuance In m_CardIssuanceList
                If cardIssue.ParentGuardianCareTakerID IsNot Nothing Then
                    _cardIssuancefromParentGrandian2.Add(cardIssue)
                End If
            Next
            _activeEBTCards = (From _Item As CardIssuance In _cardIssuancefromParentGrandian2
                               Where _Item.ParentGuardianCareTaker.ID = m_Individual.Family.ParentGuardian2.ID).ToList()

            If _activeEBTCards.Count = 0 Then
                m_SelectedMember.IsEnabled = True
            End If
            m_SelectedMember.Content = m_Individual.Family.ParentGuardian2.FirstName + " " + m_Individual.Family.ParentGuardian2.LastName & " (Parent/Guardian2)"
            m_SelectedMember.ParentGuardianCareTaker = m_Individual.Family.ParentGuardian2
            ApplicableMembersList.Add(m_SelectedMember)
        End If

        If m_Individual.Family.CareTaker IsNot Nothing Then
            m_SelectedMember = New IDCardMemberVM
            m_SelectedMember.IsEnabled = False
            Dim _cardIssuancefromCareTaker As IList(Of CardIssuance) = New List(Of CardIssuance)
            For Each cardIssue As CardIssuance In m_CardIssuanceList
                If cardIssue.ParentGuardianCareTakerID IsNot Nothing Then
                    _cardIssuancefromCareTaker.Add(cardIssue)
                End If
            Next
            _activeEBTCards = (From _Item As CardIssuance In _cardIssuancefromCareTaker
                               Where _Item.ParentGuardianCareTaker.ID = m_Individual.Family.CareTaker.ID).ToList()

            If _activeEBTCards.Count = 0 Then
                m_SelectedMember.IsEnabled = True
            End If
            m_SelectedMember.Content = m_Individual.Family.CareTaker.FirstName + " " + m_Individual.Family.CareTaker.LastName & " (CareTaker)"
            m_SelectedMember.ParentGuardianCareTaker = m_Individual.Family.CareTaker
            ApplicableMembersList.Add(m_SelectedMember)

        End If
        ' Clears the scratch reference so that no member starts out selected. Both setters mark
        ' the page dirty, and the callers reset that.
        SelectedMember = Nothing
        CardNumber = Nothing

        ' The collection was changed in place, and ObservableCollection already raised its own
        ' change events. This also notifies binding of the property itself.
        RaisePropertyChanged("ApplicableMembersList")

        Return _returnValue

    End Function
    ''' <summary>
    ''' Adds errors for one property. Card number rules are checked in order, and only the first
    ''' failure is reported: empty, length not configured, wrong length, issuer prefix, Luhn check
    ''' digit, then inventory status. Afterwards the summary is shown if any errors exist.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        Select Case propertyName
            Case StringTable.PropertyNames.CardNumber
                If (Not String.IsNullOrEmpty(CardNumber)) Then
                    ' EbtCardNumberLength is compared with Nothing, so a configured length of 0
                    ' counts as not set.
                    If (SystemConfiguration.Current.EbtCardNumberLength = Nothing) Then
                        AddValidationError(propertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.CardLengthNotSet, MessageType.Erratum)
                    ElseIf (CardNumber.Length <> SystemConfiguration.Current.EbtCardNumberLength) Then
                        ' Example: with a configured length of 16, a 15-character entry gets "Card
                        ' number must be 16 digits."
                        AddValidationError(propertyName, "Card number must be " + SystemConfiguration.Current.EbtCardNumberLength.ToString + " digits.", MessageType.Erratum)
                    ElseIf (Not String.IsNullOrEmpty(SystemConfiguration.Current.EbtCardIssuerIdentificationNumbers)) _
                      AndAlso (Not CardNumber.StartsWith(SystemConfiguration.Current.EbtCardIssuerIdentificationNumbers)) Then
                        ' The prefix rule is skipped when no issuer prefix is configured.
                        AddValidationError(propertyName, "Card number must begin with " + SystemConfiguration.Current.EbtCardIssuerIdentificationNumbers + ".", MessageType.Erratum)
                    ElseIf Not CardIssuance.IsValidLuhnCheckDigit(CardNumber) Then
                        ' Uses the Luhn check digit, so a single mistyped digit fails here before
                        ' any inventory lookup.
                        Me.AddValidationError(propertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.CheckDigitInvalid, MessageType.Erratum)
                    Else
                        'Lookup for CardNumber in Item table for SerialNumber
                        Dim m_Item As Model.Item = Nothing
                        ' Uses the first EBT product and looks up an item whose serial number
                        ' equals the card number. If no product or item is found, no error is
                        ' added and the card passes.
                        Dim ebtProduct As Product = Product.GetProducts(ProductType.EBT).FirstOrDefault()

                        If ebtProduct IsNot Nothing Then
                            m_Item = Model.Item.GetItembySerialNumber(CardNumber, ebtProduct.ID)
                        End If
                        If (Not IsNothing(m_Item)) Then
                            Dim m_Product As Product = Product.GetProduct(m_Item.ProductID)
                            If (Not IsNothing(m_Product)) Then

                                ' The product type name is compared in upper case, so "EBT Cards"
                                ' and "EBT CARDS" both match. A serial number that belongs to a
                                ' different product type gets the ItemExist error.
                                If m_Product.ProductType.Name.ToUpper() = "EBT CARDS" Then

                                    Dim _transactions As IList(Of InventoryTransaction) = InventoryTransaction.GetInventoryTransactionByItemID(m_Item.ID)
                                    If (Not IsNothing(_transactions)) Then
                                        If _transactions IsNot Nothing Then
                                            If _transactions.Count > 0 Then
                                                ' Only the first transaction returned is examined.
                                                ' Maintenance_Debit becomes "Out For Maintenance",
                                                ' Inventory_Credit becomes "Removed From Inventory",
                                                ' and Issue_Debit becomes "Issued"; the card is
                                                ' rejected as unavailable with that wording. Any
                                                ' other type passes.
                                                Dim _type As String = _transactions(0).TransactionType.Name
                                                If _type = "Maintenance_Debit" Or _type = "Issue_Debit" Or _type = "Inventory_Credit" Then
                                                    If _type = "Maintenance_Debit" Then
                                                        _type = "Out For Maintenance"
                                                    ElseIf _type = "Inventory_Credit" Then
                                                        _type = "Removed From Inventory"
                                                    Else
                                                        _type = "Issued"
                                                    End If
                                                    Dim message As String = String.Format(StringTable.EBTCardIssuance.ValidationErrorMessages.EBTCardNotAvailable, CardNumber, _type)
                                                    Me.AddValidationError(propertyName, message, MessageType.Erratum)

                                                End If
                                            End If
                                        End If
                                    End If

                                Else
                                    Me.AddValidationError(propertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.ItemExist, MessageType.Erratum)
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Reached when the card number is Nothing or empty.
                    Me.AddValidationError(propertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.CardNumber, MessageType.Erratum)
                End If

            Case StringTable.PropertyNames.SelectedMember
                If SelectedMember Is Nothing Then
                    Me.AddValidationError(propertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.SelectedMember, MessageType.Erratum)
                End If
        End Select

        ' This only ever shows the summary. OnSave and OnDeactivation hide it once the input is
        ' valid.
        If Not IsValid Then
            IsValidationErrorSummaryVisible = True
        End If
        ' Notifies both properties whichever one was validated, so both fields refresh their error
        ' display.
        RaisePropertyChanged(StringTable.PropertyNames.CardNumber, StringTable.PropertyNames.SelectedMember)
    End Sub

    ''' <summary>
    ''' In foster mode the foster child must be certified. Otherwise at least one living, non-foster
    ''' family member must be certified. On failure a message box is shown, with issuance or
    ''' replacement wording chosen by IsCardIssuance, and False is returned.
    ''' </summary>
    Private Function CanIssueCard(Optional ByVal IsCardIssuance As Boolean = True) As Boolean

        If (m_IsFoster = True) Then
            If (m_FosterIndividual.IsCertified = False) Then
                If (IsCardIssuance = True) Then
                    Me.MessageBoxVM.Show(StringTable.EBTCardIssuance.InformationalMessages.FosterChildNotCertified,
                                         StringTable.EBTCardIssuance.InformationalMessages.CertificationRequired,
                                         MessageBoxButton.OK,
                                         MessageBoxImage.Information,
                                         Nothing)

                Else

                    Me.MessageBoxVM.Show(StringTable.EBTCardReplace.InformationalMessages.FosterChildNotCertified,
                                         StringTable.EBTCardIssuance.InformationalMessages.CertificationRequired,
                                         MessageBoxButton.OK,
                                         MessageBoxImage.Information,
                                         Nothing)

                End If

                Return False
            End If
        Else
            ' Example: if the only certified living member is a foster child, Any() is False and
            ' the family is refused.
            If Not (From i In m_Family.LivingIndividuals Where Not i.IsFosterChild AndAlso i.IsCertified).Any Then
                If (IsCardIssuance = True) Then
                    Me.MessageBoxVM.Show(StringTable.EBTCardIssuance.InformationalMessages.FamilyNotCertified,
                                         StringTable.EBTCardIssuance.InformationalMessages.CertificationRequired,
                                         MessageBoxButton.OK,
                                         MessageBoxImage.Information,
                                         Nothing)

                Else

                    Me.MessageBoxVM.Show(StringTable.EBTCardReplace.InformationalMessages.FamilyNotCertified,
                                         StringTable.EBTCardIssuance.InformationalMessages.CertificationRequired,
                                         MessageBoxButton.OK,
                                         MessageBoxImage.Information,
                                         Nothing)
                End If
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Applies the same certification rule as issuance, but with replacement wording in the message
    ''' box.
    ''' </summary>
    Private Function CanReplaceCard() As Boolean
        Return Me.CanIssueCard(False)
    End Function


End Class
