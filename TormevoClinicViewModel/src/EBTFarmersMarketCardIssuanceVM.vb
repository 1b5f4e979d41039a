' View model for a screen that issues, replaces and deactivates farmers market EBT cards and
' unlocks their PINs, either for a foster child on its own or for the whole family. Initialize
' looks up the farmers market account number and card history through the food data service, then
' builds the card lists and the card holder choices. Each command builds a request from that
' loaded state, stamps the account number on it as FamilyIdentifier, and sends it to the service.
' A failure opens a response popup, and a success reloads everything through Initialize. The
' m_IsFoster flag, set during loading, decides in every request builder whether the foster
' individual or the family is sent.
Imports System.Transactions
Imports System.Collections.ObjectModel
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Framework.Exceptions
Imports Tormevo.ProxyService
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Windows
Imports System.Windows.Input
Public Class EBTFarmersMarketCardIssuanceVM
    Inherits ViewModelBase

#Region " Variables "

    ''' <summary>
    ''' Blank issuance record created on each successful account load.
    ''' </summary>
    Private m_CardIssuance As FarmersMarketCardIssuance
    Private m_CardDeactivation As FarmersMarketCardDeactivation
    Private m_DeactivateReason As Lookup.DeactivateReason

    Private m_Family As Family
    Private m_WicID As String
    Private m_ClinicID As Integer
    Private m_Application As Model.Application

    Private m_Name As String
    Private m_CardNumber As String


    ''' <summary>
    ''' Row picked in the issued-card list; the deactivate, replace and unlock PIN actions all act
    ''' on it.
    ''' </summary>
    Private m_SelectedCardHolder As FarmersMarketCardIssuanceVM
    Private m_SelectedParentGuardian As ParentGuardianCareTaker
    Private m_FamilyID As Integer
    Private m_EBTDeactivationVM As EBTFarmersMarketDeactivationVM
    ''' <summary>
    ''' Holder choices for a new card, rebuilt by PopulateMembers; it starts empty so Clear works
    ''' before the first load.
    ''' </summary>
    Private m_ApplicableMembersList As ObservableCollection(Of IDCardMemberVM) = New ObservableCollection(Of IDCardMemberVM)
    Private m_EBTCardIssuanceVMList As ObservableCollection(Of FarmersMarketCardIssuanceVM)
    Private m_EBTCardDeactivationVMList As ObservableCollection(Of FarmersMarketCardDeactivationVM)

    ''' <summary>
    ''' Bound holder selection, also used by PopulateMembers as a scratch slot while building each
    ''' holder entry.
    ''' </summary>
    Private m_SelectedMember As IDCardMemberVM = New IDCardMemberVM
    Protected m_Individual As Individual

    ''' <summary>
    ''' Shared fields, so every instance of this view model sees the lists from whichever instance
    ''' ran Initialize last.
    ''' </summary>
    Private Shared m_CardIssuanceList As IList(Of FarmersMarketCardIssuance)
    Private Shared m_CardDeactivationList As IList(Of FarmersMarketCardDeactivation)
    Private m_DoAllMemebersHaveCard As Boolean = False

    Private m_FosterIndividual As Individual
    Private m_IsFoster As Boolean = False
    Private m_VisiableFoster As Boolean = False
    Private m_FosterIndividualName As String
    Private m_ParticipantID As String
    Private m_ReplaceEBTCardControlVM As ReplaceEBTFarmersMarketCardControl

    ''' <summary>
    ''' Set only on the family path of Initialize. The request builders use it whenever m_IsFoster
    ''' is False.
    ''' </summary>
    Private m_FMFamily As Family
    ''' <summary>
    ''' Farmers market account number from the lookup, sent as FamilyIdentifier on every service
    ''' request.
    ''' </summary>
    Private m_FarmersMarketWicID As String
    ''' <summary>
    ''' Starts True and becomes False when Initialize finds no account; OnSave refuses to issue
    ''' while it is False.
    ''' </summary>
    Private m_IsAccountExist As Boolean = True

    Private m_ResponseMessagePopup As EBTResponseMessagePopup

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Just initializes the Header and HelpLink values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' Loading first matters, because Initialize goes through setters (IsAccountExist,
        ' SelectedMember) that mark the page dirty. That dirty flag is cleared at the end of this
        ' constructor.
        Initialize(ParticipantServicesNavigationManager.Current.CurrentIndividual)

        ' Set the HelpLink
        Me.HelpLink = Help.Issue_FMNP_EBT_Card

        ' Set MessageBoxVM
        Me.MessageBoxVM = New MessageBoxVM

        ' Reset IsDirty so page isn't marked based off being initialized.
        PageIsDirty = False

    End Sub


    ''' <summary>
    ''' Loads the farmers market account and the card issuance and deactivation history for the individual.
    ''' </summary>
    Private Sub Initialize(Individual As Individual)

        ' Remembers the family's WIC ID and the individual's participant ID, so the writes made
        ' during the account lookups below can be undone at the end.
        m_Family = New Family
        m_Family = Individual.Family
        m_FamilyID = m_Family.ID
        m_ClinicID = m_Family.ClinicID
        m_Individual = Individual
        m_WicID = m_Family.WicId
        m_ParticipantID = Individual.ParticipantID

        ' Foster mode is decided from the navigation manager's current individual: it must be a
        ' child whose IsFosterChild flag is set. In that mode cards belong to the child, not the
        ' family.
        m_IsFoster = (ParticipantServicesNavigationManager.Current.CurrentIndividual.IsChild AndAlso CType(ParticipantServicesNavigationManager.Current.CurrentIndividual, Child).IsFosterChild)

        If (m_IsFoster) Then
            m_FosterIndividual = Individual
            m_FosterIndividualName = m_FosterIndividual.FullName
            ' Looks up the account by the foster individual's ID. SingleOrDefault yields Nothing
            ' when no account exists and throws if more than one matches.
            Dim objFarmersMarketEbaNumber = DataServicesFactory.GetFoodDataService().GetFarmersMarketEBANumber(Nothing, Nothing, m_FosterIndividual.ID, String.Empty).SingleOrDefault
            If (objFarmersMarketEbaNumber IsNot Nothing) Then
                IsAccountExist = True
                m_FarmersMarketWicID = objFarmersMarketEbaNumber.FMNPAccountNumber
                m_FosterIndividual.ParticipantID = objFarmersMarketEbaNumber.FMNPAccountNumber
                m_CardIssuance = New FarmersMarketCardIssuance
                m_CardDeactivation = New FarmersMarketCardDeactivation
                ' GetEBTCardIssuanceFilter reads m_IsFoster and m_FosterIndividual, so both must
                ' already be set at this point.
                Dim cardHistory = DataServicesFactory.GetFoodDataService().GetFarmersMarketCardIssuances(GetEBTCardIssuanceFilter)
                m_CardDeactivationList = cardHistory.CardDeactivations.Select(Function(cd) cd).ToList
                ' The service returns issuances as tuples, and only the issuance record in Item2
                ' is kept.
                m_CardIssuanceList = cardHistory.CardIssuances.Select(Function(ci) ci.Item2).ToList
                m_EBTCardIssuanceVMList = New ObservableCollection(Of FarmersMarketCardIssuanceVM)
                For Each _CardIssuance In m_CardIssuanceList
                    m_EBTCardIssuanceVMList.Add(New FarmersMarketCardIssuanceVM(_CardIssuance))
                Next
                m_EBTCardDeactivationVMList = New ObservableCollection(Of FarmersMarketCardDeactivationVM)
                For Each _CardDeactivation In m_CardDeactivationList
                    m_EBTCardDeactivationVMList.Add(New FarmersMarketCardDeactivationVM(_CardDeactivation))
                Next
            Else
                IsAccountExist = False
                ' With no account, the method returns before the lists are rebuilt and before the
                ' restores at the end. This is harmless, because in this branch nothing was
                ' written yet. On first load, the card VM lists then stay Nothing; OnSave checks
                ' IsAccountExist before it reads EBTCardIssuanceVMList.
                Return
            End If

        Else
            If (m_Family IsNot Nothing) Then
                ' Family path: the account is looked up by family ID instead of by individual.
                Dim objFarmersMarketEbaNumber = DataServicesFactory.GetFoodDataService().GetFarmersMarketEBANumber(Nothing, m_FamilyID, Nothing, String.Empty).SingleOrDefault
                If (objFarmersMarketEbaNumber IsNot Nothing) Then
                    IsAccountExist = True
                    m_FMFamily = New Family
                    m_FMFamily = m_Family
                    m_FMFamily.WicId = objFarmersMarketEbaNumber.FMNPAccountNumber
                    m_FarmersMarketWicID = objFarmersMarketEbaNumber.FMNPAccountNumber
                Else
                    IsAccountExist = False
                    Return
                End If
                m_CardIssuance = New FarmersMarketCardIssuance
                m_CardDeactivation = New FarmersMarketCardDeactivation
                ' m_FMFamily is assigned just above, and the filter reads it, so the account
                ' lookup must come first.
                Dim cardHistory = DataServicesFactory.GetFoodDataService().GetFarmersMarketCardIssuances(GetEBTCardIssuanceFilter)
                m_CardDeactivationList = cardHistory.CardDeactivations.Select(Function(cd) cd).ToList
                m_CardIssuanceList = cardHistory.CardIssuances.Select(Function(ci) ci.Item2).ToList
                m_EBTCardIssuanceVMList = New ObservableCollection(Of FarmersMarketCardIssuanceVM)
                For Each _CardIssuance In m_CardIssuanceList
                    m_EBTCardIssuanceVMList.Add(New FarmersMarketCardIssuanceVM(_CardIssuance))
                Next
                'Populate Deactivation VM List
                m_EBTCardDeactivationVMList = New ObservableCollection(Of FarmersMarketCardDeactivationVM)
                For Each _CardDeactivation As FarmersMarketCardDeactivation In m_CardDeactivationList
                    m_EBTCardDeactivationVMList.Add(New FarmersMarketCardDeactivationVM(_CardDeactivation))
                Next
            End If
            ' Holder choices are built only for families, and only after m_CardIssuanceList is
            ' refreshed, because PopulateMembers uses it to disable holders who already have a
            ' card.
            PopulateMembers()
        End If




        RaisePropertyChanged("EBTCardIssuanceVMList")
        RaisePropertyChanged("EBTCardDeactivationVMList")
        RaisePropertyChanged("IsFoster")
        ' Clears any earlier selection and typed number so a reload after a service call starts
        ' with an empty form.
        SelectedMember = Nothing
        CardNumber = Nothing

        ' Undoes the account-number writes made through m_FMFamily and m_FosterIndividual, putting
        ' back the WIC ID and participant ID saved at the start.
        m_Family.WicId = m_WicID
        Individual.ParticipantID = m_ParticipantID

    End Sub

    ''' <summary>
    ''' Freshness caption. When the clinic is EBT-enabled and online, it shows the current time.
    ''' Otherwise it shows the end time of the first overview batch log whose BatchProcessID is 62.
    ''' It returns Nothing when there are no logs, no such log, or no end time.
    ''' </summary>
    Public ReadOnly Property DataAccurateOf As String
        Get
            If Model.Clinic.Current.IsEBTEnabled = True And DisconnectedParameters.Online = True Then
                Return "Data accurate as of " & TormevoDateTime.ToString()
            Else
                Dim batchProcessLogs = BatchProcessGroupFactory.GetOverviewBatchProcessLogs()
                If batchProcessLogs IsNot Nothing AndAlso batchProcessLogs.Count > 0 Then
                    Dim lastTime = batchProcessLogs.Where(Function(_log) _log.BatchProcessID = 62).FirstOrDefault
                    If lastTime IsNot Nothing AndAlso lastTime.ProcessEndDateTime.HasValue Then
                        Return "Data accurate as of " & lastTime.ProcessEndDateTime.Value.ToString()
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

    Public Property EBTDeactivationVM As EBTFarmersMarketDeactivationVM
        Get
            Return m_EBTDeactivationVM
        End Get
        Set(value As EBTFarmersMarketDeactivationVM)
            m_EBTDeactivationVM = value
            RaisePropertyChanged("EBTDeactivationVM")
        End Set
    End Property

    ''' <summary>
    ''' The setter always marks the page dirty, even when Initialize sets it, so callers reset
    ''' PageIsDirty after loading.
    ''' </summary>
    Public Property IsAccountExist As Boolean
        Get
            Return m_IsAccountExist
        End Get
        Set(value As Boolean)
            PageIsDirty = True
            m_IsAccountExist = value
            RaisePropertyChanged("IsAccountExist")
        End Set
    End Property

    Public Property FarmersMarketWicID() As String
        Get
            Return m_FarmersMarketWicID
        End Get
        Set(ByVal Value As String)
            m_FarmersMarketWicID = Value
            RaisePropertyChanged("FarmersMarketWicID")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selected WIC ID Number of selected foster child.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ParticipantID() As String
        Get
            Return m_ParticipantID
        End Get
        Set(ByVal Value As String)
            m_ParticipantID = Value
            RaisePropertyChanged("ParticipantID")
        End Set
    End Property

    Public Property WicID() As String
        Get
            Return m_WicID
        End Get
        Set(ByVal Value As String)
            m_WicID = Value
            RaisePropertyChanged("WicID")
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the selected card number
    ''' </summary>
    Public Property CardNumber As String
        Get
            Return m_CardNumber
        End Get
        Set(value As String)
            If Not m_CardNumber = value Then
                PageIsDirty = True
            End If
            m_CardNumber = value
            RaisePropertyChanged("CardNumber")
            ClearValidationErrors("CardNumber")
        End Set
    End Property

    ''' <summary>
    ''' Length the card number must have; Validate checks the same setting, so the input limit and
    ''' the validation stay in step.
    ''' </summary>
    Public ReadOnly Property CardNumberMaxLength() As Integer
        Get
            Return SystemConfiguration.Current.EbtCardNumberLength
        End Get
    End Property

    Public Property EBTCardDeactivationVMList As ObservableCollection(Of FarmersMarketCardDeactivationVM)
        Get
            Return m_EBTCardDeactivationVMList
        End Get
        Set(ByVal Value As ObservableCollection(Of FarmersMarketCardDeactivationVM))
            m_EBTCardDeactivationVMList = Value
            RaisePropertyChanged("EBTCardDeactivationVMList")
        End Set
    End Property
    Public Property EBTCardIssuanceVMList As ObservableCollection(Of FarmersMarketCardIssuanceVM)
        Get
            Return m_EBTCardIssuanceVMList
        End Get
        Set(ByVal Value As ObservableCollection(Of FarmersMarketCardIssuanceVM))
            m_EBTCardIssuanceVMList = Value
            RaisePropertyChanged("EBTCardIssuanceVMList")
        End Set
    End Property

    Public Property SelectedCardHolder As FarmersMarketCardIssuanceVM
        Get
            Return m_SelectedCardHolder
        End Get
        Set(value As FarmersMarketCardIssuanceVM)
            m_SelectedCardHolder = value
            RaisePropertyChanged("SelectedCardHolder")
        End Set
    End Property

    Public Property ApplicableMembersList() As ObservableCollection(Of IDCardMemberVM)
        Get
            Return m_ApplicableMembersList
        End Get
        Set(ByVal Value As ObservableCollection(Of IDCardMemberVM))
            m_ApplicableMembersList = Value
            RaisePropertyChanged("ApplicableMembersList")
        End Set
    End Property
    ''' <summary>
    ''' Unlike CardNumber, any assignment marks the page dirty, even setting Nothing during a
    ''' reload.
    ''' </summary>
    Public Property SelectedMember() As IDCardMemberVM
        Get
            Return m_SelectedMember
        End Get
        Set(ByVal Value As IDCardMemberVM)
            PageIsDirty = True
            m_SelectedMember = Value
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

    Public Property ReplaceEBTCardControlVM As ReplaceEBTFarmersMarketCardControl
        Get
            Return m_ReplaceEBTCardControlVM
        End Get
        Set
            m_ReplaceEBTCardControlVM = Value
            RaisePropertyChanged("ReplaceEBTCardControlVM")
        End Set
    End Property

    ''' <summary>
    ''' Reason choices come straight from ConfigurationVM and are not cached here.
    ''' </summary>
    Public ReadOnly Property DeactivateReason As IList(Of Lookup.DeactivateReason)
        Get
            Return ConfigurationVM.DeactivateReason
        End Get
    End Property

    ''' <summary>
    ''' The unlock PIN control is shown unless the system configuration suppresses it.
    ''' </summary>
    Public ReadOnly Property IsUnlockPINVisible() As Boolean
        Get
            Return Not SystemConfiguration.Current.SuppressEBTUnlockPIN()
        End Get
    End Property

    ''' <summary>
    ''' A new popup raises PropertyChanged only when the reference differs, so the view rebinds once
    ''' for each failure.
    ''' </summary>
    Public Property ResponseMessagePopup As EBTResponseMessagePopup
        Get
            Return m_ResponseMessagePopup
        End Get
        Set
            If m_ResponseMessagePopup IsNot Value Then
                m_ResponseMessagePopup = Value
                RaisePropertyChanged("ResponseMessagePopup")
            End If
        End Set
    End Property

#End Region

#Region " Command Methods and Properties "

    ''' <summary>
    ''' This method returns the SaveCommand object which is bound to the 
    ''' Save button.
    ''' CommandExecute is tied to the OnSave method.
    ''' CommandCanExecute is tied to HasUpdateAccess.
    ''' </summary>
    Public ReadOnly Property SaveCommand As ICommand
        Get
            ' Each read builds a fresh RelayCommand. Save needs update access under permission
            ' code 10025, and read-only mode does not block it.
            Return New RelayCommand(AddressOf OnSave, Function(a0) SecurityManager.HasUpdateAccess(10025, True))
        End Get
    End Property

    ''' <summary>
    ''' This method returns the CancelCommand object which is bound to the 
    ''' Cancel button.
    ''' CommandExecute is tied to the OnCancel method.
    ''' CommandCanExecute is always true.
    ''' </summary>
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' This method returns the ReplaceCardCommand object which is bound to the 
    ''' Replace button.
    ''' CommandExecute is tied to the OnReplace method.
    ''' CommandCanExecute is tied to <see cref="PageIsReadOnly"/>.
    ''' </summary>
    Public ReadOnly Property ReplaceCardCommand As ICommand
        Get
            ' Replace needs the same 10025 update access as Save, and it is also disabled while
            ' the page is read-only.
            Return New RelayCommand(AddressOf OnReplace, Function(a0) SecurityManager.HasUpdateAccess(10025, True) AndAlso Not PageIsReadOnly)
        End Get
    End Property

#End Region

#Region " Command Methods and Properties "

    Public ReadOnly Property DeactivationPopupCommand As ICommand
        Get
            ' Deactivation uses its own permission code, 10045, which is also given to the
            ' deactivation dialog in OnDeactivationPopup.
            Return New RelayCommand(AddressOf OnDeactivationPopup, Function(a0) SecurityManager.HasUpdateAccess(10045, True) AndAlso Not PageIsReadOnly)
        End Get
    End Property


    ''' <summary>
    ''' This method returns the UnlockPinCommand object which is bound to the 
    ''' Unlock Pin button.
    ''' CommandExecute is tied to the OnUnlockPin method.
    ''' CommandCanExecute is tied to <see cref="PageIsReadOnly"/>.
    ''' </summary>
    Public ReadOnly Property UnlockPinCommand As ICommand
        Get
            ' Unlock PIN has no permission check and is blocked only by read-only mode.
            Return New RelayCommand(AddressOf OnUnlockPin, Function(a0) Not PageIsReadOnly)
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Creates a filter to retrieve card issuance history for the participant
    ''' </summary>
    ''' <returns>EBTCardIssuanceFilter object to filter card issuance history</returns>
    Private Function GetEBTCardIssuanceFilter() As EBTCardIssuanceFilter
        ' Card history is filtered either by the foster individual or by the family carrying the
        ' farmers market account number, matching the account lookup in Initialize.
        If m_IsFoster Then
            Return New EBTCardIssuanceFilter(m_FosterIndividual, True, True)
        Else ' Return either family card issuance history
            Return New EBTCardIssuanceFilter(m_FMFamily, True, True)
        End If
    End Function
    ''' <summary>
    ''' For a family, the update names the chosen holder's caretaker and proxy, so SelectedMember
    ''' must be set. OnSave makes sure of this through Validate("SelectedMember") before calling
    ''' here.
    ''' </summary>
    Private Function CreateEBAUpdateRequest() As EBTUpdateEBARequest
        If m_IsFoster Then
            Return New EBTUpdateEBARequest(Model.Clinic.Current, m_Family, m_FosterIndividual, Nothing, Nothing)
        Else
            Return New EBTUpdateEBARequest(Model.Clinic.Current, m_FMFamily, m_Individual, m_SelectedMember.ParentGuardianCareTaker, m_SelectedMember.Proxy)
        End If
    End Function
    ''' <summary>
    ''' Same as CreateEBAUpdateRequest but with no caretaker or proxy. OnSetEBAToParentGuardian1
    ''' sends this to reset the account after a failed issue or a deactivation.
    ''' </summary>
    Private Function CreateDefaultEBARequest() As EBTUpdateEBARequest
        If m_IsFoster Then
            Return New EBTUpdateEBARequest(Model.Clinic.Current, m_Family, m_FosterIndividual, Nothing, Nothing)
        Else
            Return New EBTUpdateEBARequest(Model.Clinic.Current, m_FMFamily, m_Individual, Nothing, Nothing)
        End If
    End Function
    ''' <summary>
    ''' Uses m_CardNumber as typed. It runs only after Validate("CardNumber") has passed in OnSave.
    ''' </summary>
    Private Function CreateEBTCardIssuanceRequest() As EBTCardIssuanceRequest
        If m_IsFoster Then
            Return New EBTCardIssuanceRequest(m_CardNumber, Model.Clinic.Current, m_Family, m_FosterIndividual, Nothing, Nothing)
        Else
            Return New EBTCardIssuanceRequest(m_CardNumber, Model.Clinic.Current, m_FMFamily, m_Individual, m_SelectedMember.ParentGuardianCareTaker, m_SelectedMember.Proxy)
        End If
    End Function

    ''' <summary>
    ''' Creates a Card Deactivation request
    ''' </summary>
    ''' <returns>EBTUpdateCardStatusRequest to process card deactivation</returns>
    Private Function CreateEBTUpdateCardStatusRequestForDeactivation() As EBTUpdateCardStatusRequest
        ' Everything comes from the open deactivation dialog: its card number, its issuance ID and
        ' the ID of the chosen reason, narrowed to Short. A reason must be selected, or the
        ' dereference fails.
        Return New EBTUpdateCardStatusRequest(EBTDeactivationVM.CardNumber, Model.Clinic.Current, EBTDeactivationVM.CardIssuance.ID, CShort(EBTDeactivationVM.DeactivateReason.DeactivateReasonModel.ID))
    End Function

    ''' <summary>
    ''' Creates a Card Replacement request
    ''' </summary>
    ''' <returns>EBTCardReplacementRequest to process Card Replacement</returns>
    Private Function CreateEBTCardReplacementRequest() As EBTCardReplacementRequest
        ' Old and new numbers, the issuance ID and the reason all come from the replace dialog,
        ' not from this view model's own fields.
        Dim oldCardNumber As String = ReplaceEBTCardControlVM.OldCardNumber
        Dim newCardNumber As String = ReplaceEBTCardControlVM.NewCardNumber
        Dim cardIssuanceID As Integer = ReplaceEBTCardControlVM.CardIssuanceVM.CardIssuance.ID
        Dim deactivationReasonID As Short = CShort(ReplaceEBTCardControlVM.SelectedDeactivateReason.DeactivateReasonModel.ID)
        If m_IsFoster Then
            Return New EBTCardReplacementRequest(oldCardNumber, newCardNumber, Model.Clinic.Current, m_Family, m_FosterIndividual, Nothing, Nothing, cardIssuanceID, deactivationReasonID)
        Else
            ' For families, the caretaker and proxy come from the issuance being replaced, so the
            ' new card keeps the old holder. The individual is passed as Nothing.
            Dim pgCareTaker As ParentGuardianCareTaker = ReplaceEBTCardControlVM.CardIssuanceVM.CardIssuance.ParentGuardianCareTaker
            Dim proxy As Proxy = ReplaceEBTCardControlVM.CardIssuanceVM.CardIssuance.Proxy
            Return New EBTCardReplacementRequest(oldCardNumber, newCardNumber, Model.Clinic.Current, m_FMFamily, Nothing, pgCareTaker, proxy, cardIssuanceID, deactivationReasonID)
        End If
    End Function

    ''' <summary>
    ''' Creates an Unlock PIN request
    ''' </summary>
    ''' <returns>EBTUnlockPINRequest to process unlock PIN</returns>
    Private Function CreateEBTUnlockPINRequest() As EBTUnlockPINRequest
        ' Needs SelectedCardHolder. OnUnlockPin checks it before calling here.
        Dim cardNumber As String = SelectedCardHolder.CardNumber
        Dim cardIssuanceID As Integer = SelectedCardHolder.CardIssuance.ID
        If m_IsFoster Then
            Return New EBTUnlockPINRequest(cardNumber, Model.Clinic.Current, m_Family, m_FosterIndividual, cardIssuanceID)
        Else
            Return New EBTUnlockPINRequest(cardNumber, Model.Clinic.Current, m_FMFamily, Nothing, cardIssuanceID)
        End If
    End Function

    ''' <summary>
    ''' The popup receives both the request and the response. The optional cancelAction lets callers
    ''' reopen their own dialog when the user cancels the popup, so the entered values can be tried
    ''' again.
    ''' </summary>
    Private Sub ShowEBTResponseFailure(ByVal request As Object, ByVal response As EBTResponseMessage, Optional cancelAction As Action = Nothing)
        ResponseMessagePopup = New EBTResponseMessagePopup(request, response)
        If cancelAction IsNot Nothing Then
            AddHandler ResponseMessagePopup.PopupCancelled, Sub() cancelAction()
        End If
        ResponseMessagePopup.ShowPopup = True
    End Sub

    ''' <summary>
    ''' A success reloads the account, the history and the holder choices through Initialize, so the
    ''' grids show the new card state. It then clears the form and the dirty flag that the reload
    ''' set.
    ''' </summary>
    Private Sub ShowEBTResponseSuccess(ByVal statusMessage As String)

        ' initialize the card numbers, which will update the card holder drop
        ' down and card number field
        Initialize(m_Individual)
        SelectedMember = Nothing
        CardNumber = Nothing

        PostStatusMessage(statusMessage)

        ' Reset IsDIrty so page isn't marked based off being initialized.
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' This method validates if the card is active and if
    ''' the benefits have been issued for applicable members
    ''' If OK, then persist the Card Issuance data
    ''' </summary>
    Private Sub OnSave(NavigateTo As Object)

        ' Without an account, nothing is sent. A status message is posted instead of showing field
        ' validation.
        If IsAccountExist = False Then
            PostStatusMessage(StringTable.EBTCardIssuance.ValidationErrorMessages.CannotIssueEBTCard)
        Else
            ' A new card is issued only while the history is empty. Any existing issuance leads to
            ' the "cannot issue another" message, so further cards must go through Replace.
            If EBTCardIssuanceVMList.Count <= 0 Then
                'Validate Data
                Validate("CardNumber")
                ' Foster issuance has no holder choice, so only families need a selected member.
                If m_IsFoster = False Then Validate("SelectedMember")
                ' CanIssueCard shows its own certification message box when it fails. In that case
                ' the else branch hides the error summary if the fields were valid.
                If IsValid() AndAlso CanIssueCard() Then
                    IsValidationErrorSummaryVisible = False
                    ' The account is created or updated first, with the chosen holder, and the
                    ' card is issued only if that call succeeds. A failure at this step stops
                    ' before any card request.
                    Dim eBTUpdateEBARequest = CreateEBAUpdateRequest()
                    eBTUpdateEBARequest.FamilyIdentifier = FarmersMarketWicID
                    Dim responseMsg = DataServicesFactory.GetFoodDataService().CreateOrUpdateEBA(eBTUpdateEBARequest)
                    If EBTResponseMessage.IsFailure(responseMsg) Then
                        ShowEBTResponseFailure(eBTUpdateEBARequest, responseMsg)
                    Else
                        Dim eBTCardIssuanceRequest = CreateEBTCardIssuanceRequest()
                        eBTCardIssuanceRequest.FamilyIdentifier = FarmersMarketWicID
                        responseMsg = DataServicesFactory.GetFoodDataService().IssueEBTCard(eBTCardIssuanceRequest)
                        If EBTResponseMessage.IsFailure(responseMsg) Then
                            ' After a failed issue for a family, when the chosen holder has no
                            ' caretaker or is not parent/guardian 1, the account is reset in the
                            ' background through OnSetEBAToParentGuardian1. The failure popup is
                            ' still shown afterwards.
                            If (Not m_IsFoster) AndAlso (m_SelectedMember.ParentGuardianCareTaker Is Nothing OrElse m_Family.ParentGuardian1ID <> m_SelectedMember.ParentGuardianCareTaker.ID) Then
                                StartAsynchronousTasks(New Action() {Sub() OnSetEBAToParentGuardian1()})
                            End If
                            ShowEBTResponseFailure(eBTCardIssuanceRequest, responseMsg)
                        Else
                            ShowEBTResponseSuccess(StringTable.EBTCardIssuance.ValidationErrorMessages.EBTCardIssued)

                        End If
                    End If

                Else
                    'Show validation errors
                    IsValidationErrorSummaryVisible = Not IsValid()
                End If
            Else
                ShowMessageBox(StringTable.EBTCardIssuance.ValidationErrorMessages.CannotIssueAnotherEBTCard, "Cannot Issue Another EBT Card", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, Nothing, False, False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Leaving is delegated to the navigation manager through the back event, which handles the
    ''' save prompt for a dirty page.
    ''' </summary>
    Private Sub OnCancel(NavigateTo As Object)
        ' Publish Navigating Back event to prompt for save if dirty.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Resends the account with no caretaker or proxy and sets a household status. The status is 1
    ''' when the foster child, or for a family any living member who is not a foster child, is
    ''' certified, and 2 otherwise. The service response is not checked.
    ''' </summary>
    Private Sub OnSetEBAToParentGuardian1()
        Dim _eBTUpdateEBARequest As EBTUpdateEBARequest = CreateDefaultEBARequest()
        _eBTUpdateEBARequest.FamilyIdentifier = FarmersMarketWicID
        If m_IsFoster Then
            _eBTUpdateEBARequest.HouseholdStatusID = If(m_FosterIndividual.IsCertified, 1S, 2S)
        Else
            _eBTUpdateEBARequest.HouseholdStatusID = If(m_FMFamily.LivingIndividuals.Any(Function(i) Not i.IsFosterChild AndAlso i.IsCertified), 1S, 2S)
        End If
        DataServicesFactory.GetFoodDataService().CreateOrUpdateEBA(_eBTUpdateEBARequest)

    End Sub

    ''' <summary>
    ''' Handler for the deactivation dialog's OK. IsValid is read twice, first to hide the summary
    ''' and then to guard the service call.
    ''' </summary>
    Private Sub OnDeactivation()
        'Validate the deactivation data
        If IsValid() Then
            IsValidationErrorSummaryVisible = False
        End If
        If (IsValid()) Then
            Try
                Dim eBTUpdateCardStatusRequest As EBTUpdateCardStatusRequest = CreateEBTUpdateCardStatusRequestForDeactivation()
                Dim responseMsg As EBTResponseMessage = DataServicesFactory.GetFoodDataService().UpdateEBTFarmersMarketCardStatus(eBTUpdateCardStatusRequest)
                ' The dialog is closed before the result is checked. On failure, the popup's
                ' cancel action reopens it with the user's entries still in place.
                EBTDeactivationVM.IsCustomContentOpen = False

                If EBTResponseMessage.IsFailure(responseMsg) Then
                    'Issue with updating EBT benefits: show failure popup
                    ShowEBTResponseFailure(eBTUpdateCardStatusRequest, responseMsg, Sub()
                                                                                        ' Incase of failure, keep the dialog open for the user to re-enter values and try again!
                                                                                        EBTDeactivationVM.IsCustomContentOpen = True
                                                                                    End Sub)
                Else
                    ShowEBTResponseSuccess(StringTable.EBTCardDeactivation.InformationalMessages.CardDeactivated)
                    ' set the EBA to Parent/Guardian1 to true when there is only 1 card remaining.

                    If EBTCardIssuanceVMList IsNot Nothing AndAlso EBTCardIssuanceVMList.Count = 1 Then
                        StartAsynchronousTasks(New Action() {Sub() OnSetEBAToParentGuardian1()})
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
    ''' Each open creates a new dialog VM for the selected card, shares this page's MessageBoxVM,
    ''' and attaches OnDeactivation to the new instance's OKCommand.
    ''' </summary>
    Private Sub OnDeactivationPopup(ByVal param As Object)
        If SelectedCardHolder Is Nothing Then Return
        ClearAllValidationErrors()
        EBTDeactivationVM = New EBTFarmersMarketDeactivationVM(SelectedCardHolder.CardIssuance)
        EBTDeactivationVM.AppPermissionCode = 10045
        EBTDeactivationVM.IsCustomContentOpen = True
        EBTDeactivationVM.MessageBoxVM = MessageBoxVM
        AddHandler EBTDeactivationVM.OKCommand, AddressOf OnDeactivation
    End Sub

    ''' <summary>
    ''' The certification check runs first, with replace-specific messages. In family mode
    ''' m_FosterIndividual is Nothing, and IsFoster tells the control which case applies.
    ''' </summary>
    Private Sub OnReplace(e As Object)
        If CanReplaceCard() Then
            ReplaceEBTCardControlVM = New ReplaceEBTFarmersMarketCardControl(SelectedCardHolder, Me.m_Family.ID, m_FosterIndividual, IsFoster)
            ReplaceEBTCardControlVM.AppPermissionCode = 10025
            ReplaceEBTCardControlVM.MessageBoxVM = Me.MessageBoxVM
            ReplaceEBTCardControlVM.ShowPopup = True
            AddHandler ReplaceEBTCardControlVM.SaveButtonPressed, AddressOf OnReplaceCardSave
        End If
    End Sub

    Private Sub OnReplaceCardSave()

        If (ReplaceEBTCardControlVM IsNot Nothing) Then
            Try

                Dim eBTCardReplacementRequest As EBTCardReplacementRequest = Me.CreateEBTCardReplacementRequest()
                ' Replacement also carries the farmers market account number, like issue and
                ' unlock.
                eBTCardReplacementRequest.FamilyIdentifier = FarmersMarketWicID
                Dim responseMsg As EBTResponseMessage = DataServicesFactory.GetFoodDataService().ReplaceEBTFarmersMarketCard(eBTCardReplacementRequest)
                ' The dialog is hidden before the result is checked. On failure, the popup's
                ' cancel action shows it again so values can be re-entered.
                ReplaceEBTCardControlVM.ShowPopup = False
                If EBTResponseMessage.IsFailure(responseMsg) Then

                    'Issue with updating EBT benefits: show failure popup
                    ShowEBTResponseFailure(eBTCardReplacementRequest, responseMsg, Sub()
                                                                                       ' Incase of failure, keep the dialog open for the user to re-enter values and try again!
                                                                                       ReplaceEBTCardControlVM.ShowPopup = True
                                                                                   End Sub)
                Else
                    ShowEBTResponseSuccess(StringTable.EBTCardReplace.InformationalMessages.EBTCardReplaced)

                End If
            Catch ex As InsufficientOnHandInventoryException
                PostStatusMessage(StringTable.EBTCardDeactivation.InformationalMessages.EBTCardDeactivationFailedReason + ex.Message)
            Catch ex As Exception
                PostStatusMessage(StringTable.EBTCardReplace.InformationalMessages.ReplacementFailed)
            End Try
        End If


    End Sub

    ''' <summary>
    ''' This handles the event when the Unlock Pin button was clicked
    ''' </summary>
    ''' <param name="e"></param>
    Private Sub OnUnlockPin(ByVal e As Object)
        ' Without a selected card the click does nothing, because CreateEBTUnlockPINRequest reads
        ' the selected holder's card.
        If (Me.SelectedCardHolder IsNot Nothing) Then

            Try
                Dim eBTUnlockRequest As EBTUnlockPINRequest = Me.CreateEBTUnlockPINRequest()
                eBTUnlockRequest.FamilyIdentifier = FarmersMarketWicID
                Dim responseMsg = DataServicesFactory.GetFoodDataService().UnlockEBTCardPIN(eBTUnlockRequest)
                If EBTResponseMessage.IsFailure(responseMsg) Then

                    'Issue with updating EBT benefits: show failure popup
                    ShowEBTResponseFailure(eBTUnlockRequest, responseMsg)
                Else
                    ' A successful unlock changes no card history, so only a status message is
                    ' posted and nothing is reloaded.
                    PostStatusMessage(StringTable.EBTCardIssuance.InformationalMessages.UnlockPINSuccess)

                End If
            Catch ex As Exception
                PostStatusMessage(StringTable.EBTCardIssuance.InformationalMessages.UnloclPINFailed)
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Populates the applicable members to whom the Card Issuance has to be 
    ''' done.
    ''' </summary>
    Public Function PopulateMembers() As Boolean
        ' Builds one entry each for parent/guardian 1, parent/guardian 2 and the caretaker, when
        ' present, in that order. An entry is disabled when a loaded issuance already names that
        ' person. For example, with parent/guardian 1 ID 7, caretaker ID 9 and one issuance whose
        ' caretaker ID is 7, the list holds two entries: guardian 1 disabled and caretaker
        ' enabled.
        ApplicableMembersList.Clear()
        Dim cards = New List(Of FarmersMarketCardIssuance)
        If m_Individual.Family.ParentGuardian1 IsNot Nothing Then
            m_SelectedMember = New IDCardMemberVM()
            m_SelectedMember.IsEnabled = False

            ' Find out if the member already has EBT Card.
            Dim personalCareCardIssuances As IList(Of FarmersMarketCardIssuance) = New List(Of FarmersMarketCardIssuance)

            ' Filter the returned EBT Card Issuances to only Parent/Gaurdian
            For Each i As FarmersMarketCardIssuance In m_CardIssuanceList
                ' Only issuances tied to a parent, guardian or caretaker are kept. Issuances
                ' without one never disable an entry.
                If i.ParentGuardianCareTakerID IsNot Nothing Then personalCareCardIssuances.Add(i)
            Next

            cards = personalCareCardIssuances.Select(Function(_Item) _Item).Where(Function(_Item) _Item.ParentGuardianCareTaker.ID = m_Individual.Family.ParentGuardian1.ID).ToList

            If cards.Count = 0 Then
                m_SelectedMember.IsEnabled = True
            End If

            ' The label is first name, last name and a role suffix in parentheses, which is how
            ' the combo box tells the entries apart.
            m_SelectedMember.Content = (m_Individual.Family.ParentGuardian1.FirstName + " " + m_Individual.Family.ParentGuardian1.LastName) + " (Parent/Guardian1)"
            m_SelectedMember.ParentGuardianCareTaker = m_Individual.Family.ParentGuardian1
            ApplicableMembersList.Add(m_SelectedMember)
        End If
        If m_Individual.Family.ParentGuardian2 IsNot Nothing Then
            m_SelectedMember = New IDCardMemberVM()
            m_SelectedMember.IsEnabled = False

            ' Find out if the member already has EBT Card.
            Dim personalCareCardIssuances As IList(Of FarmersMarketCardIssuance) = New List(Of FarmersMarketCardIssuance)

            ' Filter the returned EBT Card Issuances to only Parent/Gaurdian
            For Each i As FarmersMarketCardIssuance In m_CardIssuanceList
                If i.ParentGuardianCareTakerID IsNot Nothing Then personalCareCardIssuances.Add(i)
            Next

            cards = personalCareCardIssuances.Select(Function(_Item) _Item).Where(Function(_Item) _Item.ParentGuardianCareTaker.ID = m_Individual.Family.ParentGuardian2.ID).ToList

            If cards.Count = 0 Then
                m_SelectedMember.IsEnabled = True
            End If

            m_SelectedMember.Content = (m_Individual.Family.ParentGuardian2.FirstName + " " + m_Individual.Family.ParentGuardian2.LastName) + " (Parent/Guardian2)"
            m_SelectedMember.ParentGuardianCareTaker = m_Individual.Family.ParentGuardian2
            ApplicableMembersList.Add(m_SelectedMember)
        End If

        If m_Individual.Family.CareTaker IsNot Nothing Then
            m_SelectedMember = New IDCardMemberVM()
            m_SelectedMember.IsEnabled = False

            ' Find out if the member already has EBT Card.
            Dim personalCareCardIssuances As IList(Of FarmersMarketCardIssuance) = New List(Of FarmersMarketCardIssuance)

            ' Filter the returned EBT Card Issuances to only Parent/Gaurdian
            For Each i As FarmersMarketCardIssuance In m_CardIssuanceList
                If i.ParentGuardianCareTakerID IsNot Nothing Then personalCareCardIssuances.Add(i)
            Next

            cards = personalCareCardIssuances.Select(Function(_Item) _Item).Where(Function(_Item) _Item.ParentGuardianCareTaker.ID = m_Individual.Family.CareTaker.ID).ToList

            If cards.Count = 0 Then
                m_SelectedMember.IsEnabled = True
            End If

            m_SelectedMember.Content = (m_Individual.Family.CareTaker.FirstName + " " + m_Individual.Family.CareTaker.LastName) + " (CareTaker)"
            m_SelectedMember.ParentGuardianCareTaker = m_Individual.Family.CareTaker
            ApplicableMembersList.Add(m_SelectedMember)
        End If
        ' m_SelectedMember ends up holding the last entry built, so the setter clears it and
        ' leaves no holder preselected.
        SelectedMember = Nothing
        CardNumber = Nothing
        RaisePropertyChanged("ApplicableMembersList")
    End Function

    ''' <summary>
    ''' Adds errors but never removes them. Earlier errors are cleared by the CardNumber and
    ''' SelectedMember setters or by ClearAllValidationErrors.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        Select Case propertyName
            Case "CardNumber"
                ' Checks run in order and stop at the first failure: required, length configured,
                ' exact length, configured prefix, Luhn check digit, then inventory status. For
                ' example, with a configured length of 16, a 15-character number gives "Card
                ' number must be 16 digits."
                If (Not String.IsNullOrEmpty(CardNumber)) Then
                    If SystemConfiguration.Current.EbtCardNumberLength = 0 Then
                        AddValidationError(propertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.CardLengthNotSet, MessageType.Erratum)
                    ElseIf Not CardNumber.Length = SystemConfiguration.Current.EbtCardNumberLength Then

                        AddValidationError(propertyName, "Card number must be " & SystemConfiguration.Current.EbtCardNumberLength.ToString() & " digits.", MessageType.Erratum)
                        ' Validate that the card number begins with the configured prefix
                    ElseIf Not String.IsNullOrEmpty(SystemConfiguration.Current.FMEBTNumLength) AndAlso Not CardNumber.StartsWith(SystemConfiguration.Current.FMEBTNumLength) Then
                        AddValidationError(propertyName, "Card number must begin with " & SystemConfiguration.Current.FMEBTNumLength & ".", MessageType.Erratum)
                        ' Validate the check digit
                    ElseIf Not CardIssuance.IsValidLuhnCheckDigit(CardNumber) Then
                        AddValidationError(propertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.CheckDigitInvalid, MessageType.Erratum)
                        ' Code to validate a new card issuance if it already exists in inventory.
                    Else
                        Dim cardItem As Model.Item = Nothing
                        ' The card is looked up by serial number under the first product returned
                        ' by GetProducts(5). If there is no such product or no item, the number
                        ' counts as unused and passes.
                        Dim cardProduct As Product = Product.GetProducts(5).FirstOrDefault
                        If cardProduct IsNot Nothing Then cardItem = Model.Item.GetItembySerialNumber(CardNumber, cardProduct.ID)

                        If Not IsNothing(cardItem) Then
                            Dim existProduct As Product = Product.GetProduct(cardItem.ProductID)
                            If Not IsNothing(existProduct) Then
                                ' A match under a product whose type is not EBT cards gives the
                                ' ItemExist error instead of an availability check.
                                If existProduct.ProductType.Name.ToUpper = "EBT CARDS" Then
                                    Dim InvTrns As IList(Of InventoryTransaction) = InventoryTransaction.GetInventoryTransactionByItemID(cardItem.ID)
                                    If Not IsNothing(InvTrns) Then
                                        If Not InvTrns Is Nothing Then
                                            If (InvTrns.Count > 0) Then
                                                ' The first transaction is taken as the latest one.
                                                ' Maintenance_Debit, Issue_Debit and
                                                ' Inventory_Credit are turned into readable states;
                                                ' for example, Issue_Debit yields an "Issued"
                                                ' not-available error. Any other latest type lets
                                                ' the card pass.
                                                Dim latestInvTran As String = InvTrns.Item(0).TransactionType.Name
                                                If (latestInvTran = "Maintenance_Debit") Or (latestInvTran = "Issue_Debit" Or latestInvTran = "Inventory_Credit") Then
                                                    If latestInvTran = "Maintenance_Debit" Then
                                                        latestInvTran = "Out For Maintenance"
                                                    ElseIf latestInvTran = "Inventory_Credit" Then
                                                        latestInvTran = "Removed From Inventory"
                                                    Else
                                                        latestInvTran = "Issued"
                                                    End If
                                                    AddValidationError(propertyName, String.Format(StringTable.EBTCardIssuance.ValidationErrorMessages.EBTCardNotAvailable, CardNumber, latestInvTran), MessageType.Erratum)
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    AddValidationError(propertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.ItemExist, MessageType.Erratum)
                                End If
                            End If

                        End If

                    End If
                Else
                    AddValidationError(propertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.CardNumber, MessageType.Erratum)
                End If

            ' Checks only that a holder is chosen. It is called only for families.
            Case "SelectedMember"
                If (Me.SelectedMember Is Nothing) Then
                    AddValidationError(propertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.SelectedMember, MessageType.Erratum)
                End If
        End Select

        ' Show error in error summary
        If (Not IsValid()) Then
            IsValidationErrorSummaryVisible = True
        End If
        ' Notifies both properties so the bound controls pick up the new error state, whichever
        ' one was validated.
        RaisePropertyChanged("CardNumber", "SelectedMember")
    End Sub

    ''' <summary>
    ''' For a foster child, the child itself must be certified. For a family, at least one living
    ''' member who is not a foster child must be certified; a family whose only certified member is
    ''' a foster child fails. IsCardIssuance picks issue or replace wording for the message box
    ''' shown on failure.
    ''' </summary>
    Private Function CanIssueCard(Optional IsCardIssuance As Boolean = True) As Boolean
        If m_IsFoster Then
            If m_FosterIndividual.IsCertified Then
                Return True
            Else
                If IsCardIssuance Then
                    MessageBoxVM.Show(StringTable.EBTCardIssuance.InformationalMessages.FosterChildNotCertified, StringTable.EBTCardIssuance.InformationalMessages.CertificationRequired, MessageBoxButton.OK, MessageBoxImage.Information, Nothing)
                Else
                    MessageBoxVM.Show(StringTable.EBTCardReplace.InformationalMessages.FosterChildNotCertified, StringTable.EBTCardIssuance.InformationalMessages.CertificationRequired, MessageBoxButton.OK, MessageBoxImage.Information, Nothing)
                End If
                Return False
            End If
        Else
            If m_FMFamily.LivingIndividuals.Any(Function(i) Not i.IsFosterChild AndAlso i.IsCertified) Then
                Return True
            Else
                If IsCardIssuance Then
                    MessageBoxVM.Show(StringTable.EBTCardIssuance.InformationalMessages.FamilyNotCertified, StringTable.EBTCardIssuance.InformationalMessages.CertificationRequired, MessageBoxButton.OK, MessageBoxImage.Information, Nothing)
                Else
                    MessageBoxVM.Show(StringTable.EBTCardReplace.InformationalMessages.FamilyNotCertified, StringTable.EBTCardIssuance.InformationalMessages.CertificationRequired, MessageBoxButton.OK, MessageBoxImage.Information, Nothing)
                End If
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Replacement uses the same certification rule as issuance, with the replace wording.
    ''' </summary>
    Private Function CanReplaceCard() As Boolean
        Return CanIssueCard(False)
    End Function
#End Region

End Class
