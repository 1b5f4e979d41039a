' Holds two view models and a set of composite presentation events. The family transfer view model
' creates a workflow object for a family and forwards its properties, commands and validation
' errors to it, so the view binds to one object while the workflow holds the state. The
' identification document view model loads issued and deactivated ID cards for a foster child or
' for the current individual's family. It opens a replace or issue dialog, and when that dialog
' raises its save event it calls the model to deactivate and issue cards and updates its two
' observable lists. The event classes carry payloads between view models through the event
' aggregator.
Option Strict On
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.Windows.Controls.DataVisualization.Toolkit
Imports Tormevo.Common.WebServices
Imports Tormevo.Model
Imports Tormevo.Framework.Exceptions
Imports HealthOMeterV2Scales
Imports System.Timers

Public Class InStateIndividualToFamilyTransfer
    Inherits ViewModelBase

    ''' <summary>
    ''' Passes whatever family the navigation manager currently holds, so the transfer starts from
    ''' the family on screen when no family is given.
    ''' </summary>
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentFamily)
    End Sub

    Public Sub New(Family As Family)
        Me.HelpLink = Help.Transfer_Between_Families
        Me.ListenforErrorChanges = True

        ' The workflow receives this view model as well as the family. Every forwarding property
        ' below reads through m_TransferWorkflow, so it is created here before any binding can
        ' read them.
        m_TransferWorkflow = New InStateIndividualToFamilyTransferWorkflow(Me, Family)

    End Sub

    Private m_TransferWorkflow As InStateIndividualToFamilyTransferWorkflow

    Public Property TransferWorkflow As InStateIndividualToFamilyTransferWorkflow
        Get
            Return Me.m_TransferWorkflow
        End Get
        Set(value As InStateIndividualToFamilyTransferWorkflow)
            ' The reference comparison keeps a change notification from firing when the same
            ' workflow instance is assigned again.
            If Not Me.m_TransferWorkflow Is value Then
                Me.m_TransferWorkflow = value
                RaisePropertyChanged("TransferWorkflow")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This and the other forwarding properties read from the current workflow, so replacing
    ''' TransferWorkflow changes what they return. Only TransferWorkflow itself raises a
    ''' notification.
    ''' </summary>
    Public ReadOnly Property FutureBenefitsTransferConfirmVM As FutureBenefitsTransferConfirm
        Get
            Return Me.TransferWorkflow.FutureBenefitsTransferConfirmVM
        End Get
    End Property

    Public Property FamilyInformation As FamilyInformation
        Get
            Return Me.TransferWorkflow.FamilyInformation
        End Get
        Set(value As FamilyInformation)
            Me.TransferWorkflow.FamilyInformation = value
        End Set
    End Property

    Public ReadOnly Property FamilySearch As FamilySearch
        Get
            Return Me.TransferWorkflow.FamilySearch
        End Get
    End Property

    Public Property InStateIndividualToFamilyTransferConfirmVM As InStateIndividualToFamilyTransferConfirm
        Get
            Return Me.TransferWorkflow.InStateIndividualToFamilyTransferConfirmVM
        End Get
        Set(value As InStateIndividualToFamilyTransferConfirm)
            Me.TransferWorkflow.InStateIndividualToFamilyTransferConfirmVM = value
        End Set
    End Property

    ''' <summary>
    ''' Combines the base class errors with the workflow's errors, base errors first. Concat is
    ''' lazy, so the workflow's errors are read when the result is enumerated, not when this getter
    ''' runs.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim errors = MyBase.ValidationErrors
            errors = errors.Concat(Me.TransferWorkflow.ValidationErrors)
            Return errors
        End Get
    End Property

    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            Return Me.TransferWorkflow.ThreadedCommentsVM
        End Get
    End Property

    Public Property ResponseMessagePopup As EBTResponseMessagePopup
        Get
            Return Me.TransferWorkflow.ResponseMessagePopup
        End Get
        Set(value As EBTResponseMessagePopup)
            Me.TransferWorkflow.ResponseMessagePopup = value
        End Set
    End Property


#Region "Commands"

    ''' <summary>
    ''' The commands are the workflow's own instances, returned unchanged, so their enablement and
    ''' actions are decided there.
    ''' </summary>
    Public ReadOnly Property NewFamilyCommand As System.Windows.Input.ICommand
        Get
            Return Me.TransferWorkflow.NewFamilyCommand
        End Get
    End Property

    Public ReadOnly Property TransferCommand As System.Windows.Input.ICommand
        Get
            Return Me.TransferWorkflow.TransferCommand
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return Me.TransferWorkflow.BPCancelCommand
        End Get
    End Property

#End Region


End Class

''' <summary>
''' Manages a family's or a foster child's identification cards. It lists issued and deactivated
''' cards, replaces a selected card by deactivating it and issuing a new number, and issues new
''' cards after a certification check.
''' </summary>
Public Class IssueIdentificationDocument

    Inherits ViewModelBase

    ''' <summary>
    ''' Taken from the individual in Initialize. Its ID and ClinicID are passed to the model in both
    ''' the foster and the non-foster paths.
    ''' </summary>
    Dim m_Family As Family
    Dim m_CardDeactivation As CardDeactivation
    Dim m_CardIssuance As CardIssuance
    Dim m_SelectedCardIssuanceVM As CardIssuanceVM
    ''' <summary>
    ''' Backs CardIssuanceVMList. It holds every issued card loaded in Initialize plus the cards
    ''' added on save, not only a selection.
    ''' </summary>
    Dim m_SelectedCardIssuanceVMList As ObservableCollection(Of CardIssuanceVM)
    Dim m_CardDeactivationVMList As ObservableCollection(Of CardDeactivationVM)
    Dim m_CardIssuanceList As IList(Of CardIssuance)
    Dim m_CardDeactivationList As IList(Of CardDeactivation)

    Dim m_ReplaceIDCardVM As ReplaceIDCardVM
    Dim m_IssueNewIDCardVM As IssueNewIDCardVM

    ''' <summary>
    ''' Set only in foster mode. Otherwise it stays Nothing and is passed as Nothing to the dialogs
    ''' and to the model calls.
    ''' </summary>
    Dim m_FosterIndividual As Individual
    Dim m_IsFoster As Boolean = False

    Public ReadOnly Property CardIssuanceVMList As ObservableCollection(Of CardIssuanceVM)
        Get
            Return m_SelectedCardIssuanceVMList
        End Get
    End Property

    Public ReadOnly Property CardDeactivationVMList As ObservableCollection(Of CardDeactivationVM)
        Get
            Return m_CardDeactivationVMList
        End Get
    End Property

    Public Property SelectedCardIssuanceVM As CardIssuanceVM
        Get
            Return m_SelectedCardIssuanceVM
        End Get
        Set(value As CardIssuanceVM)
            Me.m_SelectedCardIssuanceVM = value
            RaisePropertyChanged("SelectedCardIssuanceVM")
        End Set
    End Property

    Public Property ReplaceIDCardVM As ReplaceIDCardVM
        Get
            Return m_ReplaceIDCardVM
        End Get
        Set(value As ReplaceIDCardVM)
            Me.m_ReplaceIDCardVM = value
            RaisePropertyChanged("ReplaceIDCardVM")
        End Set
    End Property

    Public Property IssueNewIDCardVM As IssueNewIDCardVM
        Get
            Return m_IssueNewIDCardVM
        End Get
        Set(value As IssueNewIDCardVM)
            Me.m_IssueNewIDCardVM = value
            RaisePropertyChanged("IssueNewIDCardVM")
        End Set
    End Property

    ''' <summary>
    ''' The getter ignores the base value and is computed from the two dialog view models. Setting
    ''' False also clears both dialogs' flags, while setting True reaches only the base property.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Set(value As Boolean)
            If value = False Then

                If m_ReplaceIDCardVM IsNot Nothing Then
                    m_ReplaceIDCardVM.PageIsDirty = False
                End If

                If m_IssueNewIDCardVM IsNot Nothing Then
                    m_IssueNewIDCardVM.PageIsDirty = False
                End If
            End If
            MyBase.PageIsDirty = value
        End Set
        Get
            ' Returns True when either dialog exists and is dirty. For example, with no replace
            ' dialog and a dirty issue dialog the result is True, and with neither dialog created
            ' it is False.
            If m_ReplaceIDCardVM Is Nothing OrElse m_ReplaceIDCardVM.PageIsDirty = False Then
                Return m_IssueNewIDCardVM IsNot Nothing AndAlso m_IssueNewIDCardVM.PageIsDirty = True
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property IsFoster As Boolean
        Get
            Return m_IsFoster
        End Get
    End Property

#Region "Constructor"

    Public Sub New()

        HelpLink = Help.Identification_Document

        ' Initialize loads both card lists before MessageBoxVM exists, so nothing during loading
        ' can show a message box through it.
        Initialize(ParticipantServicesNavigationManager.Current.CurrentIndividual)
        MessageBoxVM = New MessageBoxVM()

    End Sub

    ''' <summary>
    ''' The foster test reads the navigation manager's current individual, while the family and the
    ''' foster individual come from the parameter. If the individual is not a foster child and has
    ''' no family, the lists stay Nothing and both list properties return Nothing.
    ''' </summary>
    Private Sub Initialize(Individual As Individual)

        m_Family = New Family
        m_Family = Individual.Family


        ' AndAlso guards the cast, so CType to Child runs only when IsChild is true.
        If ParticipantServicesNavigationManager.Current.CurrentIndividual.IsChild AndAlso CType(ParticipantServicesNavigationManager.Current.CurrentIndividual, Child).IsFosterChild Then
            m_IsFoster = True
            m_FosterIndividual = Individual
            m_CardIssuance = New CardIssuance
            m_CardDeactivation = New CardDeactivation

            m_CardIssuanceList = New List(Of CardIssuance)
            m_CardDeactivationList = New List(Of CardDeactivation)

            ' Foster cards are looked up by the individual's ID, while the family branch below
            ' looks them up by family ID.
            m_CardIssuanceList = m_CardIssuance.GetFosterCardIssuances(m_FosterIndividual.ID)
            m_CardDeactivationList = m_CardDeactivation.GetIDCardDeactivationsByFosterIndividualID(m_FosterIndividual.ID)

            m_SelectedCardIssuanceVMList = New ObservableCollection(Of CardIssuanceVM)

            ' Each model record is wrapped in its own view model, so the bound lists and the model
            ' lists are separate collections.
            For Each cardissuance In m_CardIssuanceList
                m_SelectedCardIssuanceVMList.Add(New CardIssuanceVM(cardissuance))
            Next

            m_CardDeactivationVMList = New ObservableCollection(Of CardDeactivationVM)

            For Each carddeactivation In m_CardDeactivationList
                m_CardDeactivationVMList.Add(New CardDeactivationVM(carddeactivation))
            Next
        Else
            m_IsFoster = False
            If m_Family IsNot Nothing Then

                m_CardIssuance = New CardIssuance
                m_CardDeactivation = New CardDeactivation
                m_CardIssuanceList = New List(Of CardIssuance)
                m_CardDeactivationList = New List(Of CardDeactivation)

                m_CardIssuanceList = m_CardIssuance.GetCardIssuances(m_Family.ID)
                m_CardDeactivationList = m_CardDeactivation.GetIDCardDeactivationsByFamily(m_Family.ID)

                m_SelectedCardIssuanceVMList = New ObservableCollection(Of CardIssuanceVM)

                For Each cardissuance In m_CardIssuanceList
                    m_SelectedCardIssuanceVMList.Add(New CardIssuanceVM(cardissuance))
                Next

                m_CardDeactivationVMList = New ObservableCollection(Of CardDeactivationVM)

                For Each carddeactivation In m_CardDeactivationList
                    m_CardDeactivationVMList.Add(New CardDeactivationVM(carddeactivation))
                Next

            End If
        End If

        ' Error listening is switched on after the lists are loaded, in both branches.
        ListenforErrorChanges = True

    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each read builds a new RelayCommand. Replace and issue are enabled only while the page is
    ''' not read-only, and cancel has no condition.
    ''' </summary>
    Public ReadOnly Property ReplaceCardCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnReplaceCard, Function() PageIsReadOnly = False)
        End Get
    End Property

    Public ReadOnly Property IssueNewCardCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnIssueNewCard, Function() PageIsReadOnly = False)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Command Actions"

    ''' <summary>
    ''' Builds the replace dialog from the currently selected card, opens it and subscribes to its
    ''' save event. Both branches build the dialog the same way and pass IsFoster through, so the
    ''' dialog handles the difference itself.
    ''' </summary>
    Private Sub OnReplaceCard(ReplaceCardIssuance As Object)

        If (IsFoster)
            ReplaceIDCardVM = New ReplaceIDCardVM(Me.SelectedCardIssuanceVM, m_Family.ID, m_FosterIndividual, IsFoster)
            ReplaceIDCardVM.IsCustomContentOpen = True
            AddHandler ReplaceIDCardVM.SaveButtonPressed, AddressOf OnReplaceCardSave
        Else
            ReplaceIDCardVM = New ReplaceIDCardVM(Me.SelectedCardIssuanceVM, m_Family.ID, m_FosterIndividual, IsFoster)
            ReplaceIDCardVM.IsCustomContentOpen = True
            AddHandler ReplaceIDCardVM.SaveButtonPressed, AddressOf OnReplaceCardSave

        End If

    End Sub
    ''' <summary>
    ''' Runs in this order: close the dialog, deactivate the old card, issue the new number, then
    ''' update the lists. If deactivation throws InsufficientOnHandInventoryException, a status
    ''' message is posted and the method returns before anything is issued, so the lists stay
    ''' unchanged. Other exceptions are not caught here.
    ''' </summary>
    Private Sub OnReplaceCardSave()

        ReplaceIDCardVM.IsCustomContentOpen = False

        If (ReplaceIDCardVM IsNot Nothing) Then
            ' A fresh deactivation record is filled with the family and the chosen reason.
            ' DeactivateIDCard then returns the saved record, which replaces this one.
            m_CardDeactivation = New CardDeactivation
            m_CardDeactivation.FamilyID = m_Family.ID
            m_CardDeactivation.Family = m_Family
            m_CardDeactivation.lkDeactivateReasonID = (ReplaceIDCardVM.SelectedDeactivateReason?.DeactivateReasonModel).ID

            Try
                m_CardDeactivation = m_CardDeactivation.DeactivateIDCard(ReplaceIDCardVM.CardIssuanceVM.CardIssuance, IsFoster, m_FosterIndividual)
            Catch ex As InsufficientOnHandInventoryException
                PostStatusMessage("Deactivation failed.  Reason: " + ex.Message)
                Return
            End Try

        End If

        m_CardIssuance = New CardIssuance

        ' The foster path passes m_Family.ID. The family path passes the FamilyID stored on the
        ' deactivation, which was set from the same m_Family.ID above.
        If IsFoster Then
            m_CardIssuance.FosterIndividual = m_FosterIndividual
            m_CardIssuance = m_CardIssuance.IssueIDCard(ReplaceIDCardVM.NewCardNumber, m_Family.ID, m_Family.ClinicID, m_FosterIndividual, IsFoster)
        Else
            ' Copying the parent, guardian or caretaker and the proxy from the replaced card keeps
            ' the new card with the same holder.
            m_CardIssuance.ParentGuardianCareTaker = ReplaceIDCardVM.CardIssuanceVM.CardIssuance.ParentGuardianCareTaker
            m_CardIssuance.Proxy = ReplaceIDCardVM.CardIssuanceVM.CardIssuance.Proxy
            m_CardIssuance = m_CardIssuance.IssueIDCard(ReplaceIDCardVM.NewCardNumber, m_CardDeactivation.FamilyID, m_Family.ClinicID, m_FosterIndividual, IsFoster)
        End If

        ' A Nothing result from IssueIDCard is reported as no ID cards in inventory. At this
        ' point the deactivation call has already run, so the replaced card still moves from
        ' the issued list to the deactivated list.
        If (m_CardIssuance Is Nothing) Then
            CardIssuanceVMList.Remove(ReplaceIDCardVM.CardIssuanceVM)
            CardDeactivationVMList.Add(New CardDeactivationVM(m_CardDeactivation))
            RaisePropertyChanged("CardDeactivationVMList", "CardIssuanceVMList")
            ShowMessageBox("ID Cards are not availble in Inventory Product", "Note", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnMessageBoxClosed, False)
        Else

            ' The old card moves from the issued list to the deactivated list and the new card is
            ' added before the ID check below runs. The lists therefore change even when the save
            ' is then reported as an error.
            CardIssuanceVMList.Remove(ReplaceIDCardVM.CardIssuanceVM)
            CardDeactivationVMList.Add(New CardDeactivationVM(m_CardDeactivation))
            CardIssuanceVMList.Add(New CardIssuanceVM(m_CardIssuance))

            RaisePropertyChanged("CardDeactivationVMList", "CardIssuanceVMList")

            ' Success needs nonzero IDs on both the deactivation and the new issuance. On success
            ' the dirty flag is cleared, which also clears the dialogs' flags, and the page
            ' navigates to "PrescribeFood". Otherwise an error status is posted and the page stays
            ' open.
            If (m_CardDeactivation.ID <> 0 AndAlso m_CardIssuance.ID <> 0) Then
                PostStatusMessage(StringTable.IDCardIssuance.CardDeactivated)
                Me.PageIsDirty = False
                EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish("PrescribeFood")

            Else
                PostStatusMessage(StringTable.IDCardIssuance.ErrorOnSaving)
            End If

        End If

    End Sub


    ''' <summary>
    ''' The parameter is ignored, and cancel always navigates back.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Checks certification first: by the individual's ID for a foster child, by family ID
    ''' otherwise. Without certification only a message is shown and no dialog is created.
    ''' </summary>
    Private Sub OnIssueNewCard(ByVal param As Object)

        If (IsFoster) Then

            If CardIssuance.CheckFosterChildCertification(m_FosterIndividual.ID) Then
                IssueNewIDCardVM = New IssueNewIDCardVM(m_FosterIndividual, IsFoster)
                ' When the foster child already has a card, a message is shown and the dialog is
                ' not opened. The save handler is still attached to the new dialog instance.
                Dim CardHave As Boolean = IssueNewIDCardVM.CheckCardAlreadyIssuesToFosterChild()

                If CardHave = True Then
                    ShowMessageBox(String.Format(StringTable.IDCardIssuance.FosterChildHaveIDCard, m_FosterIndividual.FullName), "Note", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnMessageBoxClosed, False)
                Else
                    IssueNewIDCardVM.IsCustomContentOpen = True
                End If
                AddHandler IssueNewIDCardVM.SaveButtonPressed, AddressOf OnIssueNewCardSave

            Else
                ShowMessageBox(String.Format(StringTable.IDCardIssuance.FosterCertificationRequiredMessage, m_FosterIndividual.FullName), "Note", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnMessageBoxClosed, False)
            End If

        Else

            If CardIssuance.CheckCertification(m_Family.ID) Then
                IssueNewIDCardVM = New IssueNewIDCardVM(m_Family, IsFoster)
                ' A True result is treated as every member already having a card, and it leads to
                ' the message instead of opening the dialog.
                Dim HaveIDCards As Boolean = IssueNewIDCardVM.PopulateMembers()

                If HaveIDCards = True Then
                    ShowMessageBox(StringTable.IDCardIssuance.AllMemebersHaveIDCard, "Note", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnMessageBoxClosed, False)
                Else
                    IssueNewIDCardVM.IsCustomContentOpen = True
                    ' The family dialog shares this view model's MessageBoxVM, so its messages
                    ' appear through this page's message box.
                    IssueNewIDCardVM.MessageBoxVM = MessageBoxVM
                End If

                AddHandler IssueNewIDCardVM.SaveButtonPressed, AddressOf OnIssueNewCardSave

            Else
                ShowMessageBox(StringTable.IDCardIssuance.CertificationRequiredMessage, "Note", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnMessageBoxClosed, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The message boxes on this page require a closed callback, but no action follows any of them.
    ''' </summary>
    Private Sub OnMessageBoxClosed(ByVal e As MessageBoxButtonPressedEventArgs)

    End Sub

    ''' <summary>
    ''' Issues a card from the dialog's number. A Nothing result leaves the list unchanged and shows
    ''' the inventory message. Any other result is added to the list before its ID is checked.
    ''' </summary>
    Private Sub OnIssueNewCardSave()

        IssueNewIDCardVM.IsCustomContentOpen = False
        m_CardIssuance = New CardIssuance

        If IsFoster Then
            m_CardIssuance.FosterIndividual = m_FosterIndividual
            m_CardIssuance = m_CardIssuance.IssueIDCard(IssueNewIDCardVM.CardNumber, m_Family.ID, m_Family.ClinicID, m_FosterIndividual, IsFoster)
        Else
            ' The card goes to the member chosen in the dialog, taking that member's parent,
            ' guardian or caretaker and proxy.
            m_CardIssuance.ParentGuardianCareTaker = IssueNewIDCardVM.SelectedMember.ParentGuardianCareTaker
            m_CardIssuance.Proxy = IssueNewIDCardVM.SelectedMember.Proxy
            m_CardIssuance = m_CardIssuance.IssueIDCard(IssueNewIDCardVM.CardNumber, m_Family.ID, m_Family.ClinicID, m_FosterIndividual, IsFoster)
        End If

        If (m_CardIssuance Is Nothing) Then
            ShowMessageBox("ID Cards are not availble in Inventory Product", "Note", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnMessageBoxClosed, False)
        Else
            CardIssuanceVMList.Add(New CardIssuanceVM(m_CardIssuance))
            RaisePropertyChanged("CardIssuanceVMList")

            If (m_CardIssuance.ID <> 0) Then
                ' The status message must read CardNumber before the next step clears it.
                PostStatusMessage(String.Format(StringTable.IDCardIssuance.NewCardIssued, IssueNewIDCardVM.CardNumber))

                ' Clearing the number after success leaves the dialog empty if it is used again.
                IssueNewIDCardVM.CardNumber = Nothing
                Me.PageIsDirty = False

                EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish("PrescribeFood")

            Else
                PostStatusMessage(StringTable.IDCardIssuance.ErrorOnSaving)
            End If
        End If
    End Sub

#End Region

End Class

#Region "HealthOMeter"

' Event used for entering values from Scale into the UI
Public Class HealthOMeterValuesChangedEvent

    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of ScaleReading)

End Class

#End Region


#Region "LabResultsView "

#Region "Contact Picker LabView"

''' <summary>
''' Event raised when Contact picker Add button is clicked.
''' </summary>
Public Class AnthropometricContactAddButtonClicked
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Boolean)
End Class

''' <summary>
''' Event raised when Contact picker Add button is clicked.
''' </summary>
Public Class BloodWorkContactAddButtonClicked
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Boolean)
End Class

''' <summary>
''' Event raised when Contact picker Add button is clicked.
''' </summary>
Public Class LeadTestContactAddButtonClicked
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Boolean)
End Class

''' <summary>
''' Event raised when Contact picker x button is clicked.
''' </summary>
Public Class AnthropometricContactClearButtonClicked
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Boolean)
End Class

''' <summary>
''' Event raised when Contact picker x button is clicked.
''' </summary>
Public Class BloodWorkContactClearButtonClicked
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Boolean)
End Class

''' <summary>
''' Event raised when Contact picker x button is clicked.
''' </summary>
Public Class LeadTestContactClearButtonClicked
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Boolean)
End Class

#End Region

#Region "ChildPlaceholder"

''' <summary>
''' A composite presentation event whose payload is typed Object, so subscribers must cast whatever
''' the publisher sends.
''' </summary>
Public Class LinkChildToWomanShowPopUpChangedLabView
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Object)
End Class

#End Region

#Region "BloodWork results"

''' <summary>
''' Event raised when Retrieve blood work button is clicked.
''' </summary>
Public Class RetrieveBloodWorkButtonClicked
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Boolean)
End Class

''' <summary>
''' Event raised when Retrieve blood work Screen Loaded
''' </summary>
Public Class RetrieveBloodWorkMessagePublishEvent
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of String)
End Class

#End Region

#End Region
