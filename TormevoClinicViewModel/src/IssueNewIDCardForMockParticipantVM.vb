' Backs a popup for issuing a new ID card to a mock participant. The constructor loads the
' participant's existing card issuances. The bound card number is validated as it changes and
' again when Save is pressed, and so is a deactivation reason when an old card number is present.
' A successful Save only raises SaveButtonPressed, leaving persistence to the listener, while
' Cancel either closes the popup or first asks whether to save. EBT mode switches both the card
' number length limit and the card number rules to their EBT versions.
Imports System.Collections.ObjectModel
Imports Tormevo.Model.CardIssuance
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Windows
Imports Tormevo.Clinic.ViewModel.Lookup

Public Class IssueNewIDCardForMockParticipantVM
    Inherits ViewModelBase
    '   member variables
    Protected m_MockParticipant As Model.MockParticipant
    Private Shadows m_ShowPopup As Boolean
    ''' <summary>
    ''' Shared, so every instance sees the list loaded by the most recently constructed instance
    ''' that had a non-null participant.
    ''' </summary>
    Private Shared m_CardIssuanceList As IList(Of Model.CardIssuance)
    Private Shared m_CardIssuance As Model.CardIssuance
    Private m_ApplicableMembersList As ObservableCollection(Of IDCardMemberVM)
    Private m_SelectedMember As IDCardMemberVM
    Private m_IsValidationActive As Boolean = True
    Private ReadOnly m_PropertiesToValidate As String() = New String() {"CardNumber", "SelectedMember"}
    Private m_IsCertified As Boolean
    Private m_DoAllMemebersHaveCard As Boolean = True
    Private m_ActiveMemberList As IList(Of Model.CardIssuance)

    Public Event SaveButtonPressed()

    '   properties
    Public Shadows Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

#Region " EBT Properties "

    Private m_IsEBTEnabled As Boolean
    Private m_OldCardNumber As String
    Private m_CardNumber As String

    Public Property IsEBTEnabled As Boolean
        Get
            Return m_IsEBTEnabled
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_IsEBTEnabled, value) Then
                m_IsEBTEnabled = value
                ' Also raises change notification for CardNumberMaxLength, because that getter
                ' derives from this flag.
                ProcessPropertyChanged(False, "IsEBTEnabled", "CardNumberMaxLength")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Example: with EBT off the limit is 16; with EBT on it is whatever EbtCardNumberLength the
    ''' current system configuration holds.
    ''' </summary>
    Public ReadOnly Property CardNumberMaxLength As Integer
        Get
            If m_IsEBTEnabled Then
                Return Model.SystemConfiguration.Current.EbtCardNumberLength
            Else
                Return 16
            End If
        End Get
    End Property

    Public Property OldCardNumber As String
        Get
            Return m_OldCardNumber
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_OldCardNumber, value) Then
                m_OldCardNumber = value
                ' IsOldCardNumberVisible is recomputed from this value, and it in turn decides
                ' whether the deactivation reason is validated.
                ProcessPropertyChanged(False, "OldCardNumber", "IsOldCardNumberVisible")
            End If
        End Set
    End Property

    Public ReadOnly Property IsOldCardNumberVisible As Boolean
        Get
            ' Whitespace-only values count as absent, so they hide the old number and skip
            ' replacement-reason validation.
            Return Not String.IsNullOrWhiteSpace(m_OldCardNumber)
        End Get
    End Property

    Public Property CardNumber As String
        Get
            Return m_CardNumber
        End Get
        Set(value As String)
            If Not Object.Equals(m_CardNumber, value) Then
                m_CardNumber = value
                ProcessPropertyChanged("CardNumber")
            End If
        End Set
    End Property

#End Region

    Public Property SelectedMember() As IDCardMemberVM
        Get
            Return m_SelectedMember
        End Get
        Set(ByVal value As IDCardMemberVM)
            If Not m_SelectedMember Is value Then
                m_SelectedMember = value
                ProcessPropertyChanged("SelectedMember")
            End If
        End Set
    End Property

    Public Property ApplicableMembersList() As ObservableCollection(Of IDCardMemberVM)
        Get
            Return m_ApplicableMembersList
        End Get
        Set(ByVal value As ObservableCollection(Of IDCardMemberVM))
            If Not value Is m_ApplicableMembersList Then
                m_ApplicableMembersList = value
                ProcessPropertyChanged(False, "ApplicableMembersList")
            End If
        End Set
    End Property

    Public ReadOnly Property MockParticipantName() As String
        Get
            ' Needs a non-null participant from the constructor.
            Return m_MockParticipant.FirstName & " " & m_MockParticipant.LastName
        End Get
    End Property

    Private m_DeactivationReasons As IList(Of Lookup.DeactivateReason) = Nothing

    Public ReadOnly Property DeactivationReasons As IList(Of Lookup.DeactivateReason)
        Get
            ' Loaded on first read and cached for this instance; later reads return the same list.
            m_DeactivationReasons = If(m_DeactivationReasons, LookupBase.EnsureActiveLookups(Of Lookup.DeactivateReason)(ConfigurationVM.DeactivateReason))
            Return m_DeactivationReasons
        End Get
    End Property

    Private m_SelectedDeactivateReason As Lookup.DeactivateReason
    Public Property SelectedDeactivateReason() As Lookup.DeactivateReason
        Get
            Return m_SelectedDeactivateReason
        End Get
        Set(ByVal value As Lookup.DeactivateReason)
            If Not m_SelectedDeactivateReason Is value Then
                m_SelectedDeactivateReason = value
                ProcessPropertyChanged("SelectedDeactivateReason")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fields are set directly, so no change notifications fire during construction. The old card
    ''' number is kept only in EBT mode; otherwise it stays Nothing, which hides it and skips
    ''' replacement-reason validation.
    ''' </summary>
    Public Sub New(ByVal MockParticipant As Model.MockParticipant,
                   ByVal IsEBTEnabled As Boolean,
                   Optional OldCardNumber As String = Nothing)

        m_MockParticipant = MockParticipant
        If Not m_MockParticipant Is Nothing Then
            m_CardIssuance = New Model.CardIssuance
            m_CardIssuanceList = m_CardIssuance.GetCardIssuances(m_MockParticipant.ID)
        End If

        m_IsEBTEnabled = IsEBTEnabled
        If IsEBTEnabled Then
            m_OldCardNumber = OldCardNumber
        End If

        ListenforErrorChanges = True

    End Sub

    ''' <summary>
    ''' Each read builds a new RelayCommand bound to the save handler.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnIssueNewCardSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnIssueNewCardCancel)
        End Get
    End Property

    Private Sub OnIssueNewCardSave(ByVal param As Object)
        ' Validates the card number and the deactivation reason, and raises the event only when
        ' ValidateProperties returns True.
        If ValidateProperties(New String() {"CardNumber", "SelectedDeactivateReason"}) Then
            RaiseEvent SaveButtonPressed()
        End If

    End Sub

    Private Sub OnIssueNewCardCancel(ByVal param As Object)

        ' A prompt appears only for unsaved edits on an editable page; otherwise a synthetic No
        ' result closes the popup without asking.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage,
                            "Confirm Save",
                            MessageBoxButton.YesNoCancel,
                            MessageBoxImage.Question,
                            AddressOf OnCancelConfirmation,
                            False
                           )
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If

    End Sub

    ''' <summary>
    ''' No closes the popup and clears the dirty flag, and Yes runs the same validated save path.
    ''' Cancel, or any other result, changes nothing.
    ''' </summary>
    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.No Then
            ShowPopup = False
            PageIsDirty = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnIssueNewCardSave(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Creates an unselected member entry and stores it in the backing field rather than the
    ''' property, so no SelectedMember notification is raised. It then appends the entry to
    ''' ApplicableMembersList, which must already be assigned.
    ''' </summary>
    Private Sub AddApplicableMember(ByVal IsEnabled As Boolean,
                                    ByVal Content As String,
                                    ByVal _ParentGuardianCareTaker As Model.ParentGuardianCareTaker,
                                    ByVal _Proxy As Model.Proxy)

        m_SelectedMember = New IDCardMemberVM
        m_SelectedMember.IsEnabled = IsEnabled
        m_SelectedMember.IsSelected = False
        m_SelectedMember.Content = Content
        m_SelectedMember.ParentGuardianCareTaker = _ParentGuardianCareTaker
        m_SelectedMember.Proxy = _Proxy
        ApplicableMembersList.Add(m_SelectedMember)

    End Sub

    ''' <summary>
    ''' Rebuilds m_ActiveMemberList from the loaded issuances, keeping those tied to a
    ''' parent/guardian/caretaker; the constructor must already have loaded m_CardIssuanceList.
    ''' </summary>
    Private Sub DetermineParentGuardianCareTaker()
        'walk the member list and determine if anyone already has an active card
        m_ActiveMemberList = New List(Of Model.CardIssuance)
        For Each item As Model.CardIssuance In m_CardIssuanceList
            If item.ParentGuardianCareTakerID.HasValue Then
                m_ActiveMemberList.Add(item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works like DetermineParentGuardianCareTaker but keeps proxy issuances. Each call replaces
    ''' the list, so whichever of the two ran last decides its contents.
    ''' </summary>
    Private Sub DetermineProxy()
        m_ActiveMemberList = New List(Of Model.CardIssuance)
        'Walk the member list and determine if anyone already has an active card
        For Each item As Model.CardIssuance In m_CardIssuanceList
            If item.ProxyID.HasValue Then
                m_ActiveMemberList.Add(item)
            End If
        Next
    End Sub

    Protected Overrides Sub OnPropertyChangedValidate(ByVal e As PropertyChangedEventArgs)

        ' Base validation runs first, then the checks for this view's own fields.
        MyBase.OnPropertyChangedValidate(e)

        Select Case e.PropertyName
            Case "CardNumber"

                If m_IsEBTEnabled Then
                    EBTCardValidation.ValidateCardNumber(Me, e, CardNumber)
                Else
                    ' Outside EBT mode the only rule applied here is that the number is not blank.
                    If String.IsNullOrWhiteSpace(CardNumber) Then
                        AddValidationError(e.PropertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.CardNumber, MessageType.Erratum)
                    End If
                End If

            Case "SelectedDeactivateReason"
                ' A replacement reason is checked only when an old card number is present, that
                ' is, when a card is being replaced.
                If IsOldCardNumberVisible Then
                    EBTCardValidation.ValidateReplacementReason(Me, e, SelectedDeactivateReason)
                End If


        End Select

    End Sub


End Class
