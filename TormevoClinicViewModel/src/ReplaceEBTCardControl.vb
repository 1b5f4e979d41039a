' Backs a popup for replacing an EBT card. The user edits a new card number and picks a
' deactivation reason, while the card holder name and old card number are read from the
' CardIssuanceVM passed in. The save command validates both inputs and, if they pass, raises
' SaveButtonPressed; nothing is persisted here. Cancel closes the popup at once when nothing was
' edited, and otherwise asks the user to save, discard, or stay.
Imports System.ComponentModel
Imports System.Windows

Public Class ReplaceEBTCardControl

    Inherits ViewModelBase

    Sub New(CardIssuanceVM As CardIssuanceVM, FamilyID As Integer, Individual As Model.Individual, IsFoster As Boolean)
        Me.CardIssuanceVM = CardIssuanceVM
        ' Starts clean, so Cancel closes the popup without asking until one of the field setters
        ' marks the page dirty.
        PageIsDirty = False

        ' Turns on real-time validation of form fields.  Usually turned on by OnSaveInitiated() at save time, but
        ' we don't save there, so we don't want to wait for save to activate showing error messages interactively
        ListenforErrorChanges = True

    End Sub

    Private m_SelectedDeactivateReason As Lookup.DeactivateReason
    Private m_NewCardNumber As String

    ''' <summary>
    ''' Raised only from ReplaceCardSave, and only after both validators leave the view model valid;
    ''' whoever handles it must do the actual replacement.
    ''' </summary>
    Public Event SaveButtonPressed()

    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Cancel and the "No" answer dismiss the popup by setting this to False; the change
    ''' notification lets a binding react.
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

    ''' <summary>
    ''' Clears this field's earlier errors before storing the value, and marks the page dirty even
    ''' when the same value is set again.
    ''' </summary>
    Public Property SelectedDeactivateReason As Lookup.DeactivateReason
        Get
            Return m_SelectedDeactivateReason
        End Get
        Set(ByVal value As Lookup.DeactivateReason)
            ClearValidationErrors("SelectedDeactivateReason")
            m_SelectedDeactivateReason = value
            PageIsDirty = True
            RaisePropertyChanged("SelectedDeactivateReason")
        End Set
    End Property

    ''' <summary>
    ''' Like SelectedDeactivateReason, any assignment marks the page dirty, so Cancel will then ask
    ''' for confirmation.
    ''' </summary>
    Public Property NewCardNumber As String
        Get
            Return m_NewCardNumber
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("NewCardNumber")
            PageIsDirty = True
            m_NewCardNumber = value
            RaisePropertyChanged("NewCardNumber")
        End Set
    End Property

    Public ReadOnly Property CardNumberMaxLength() As Integer
        Get
            ' Read from system configuration on every get rather than cached here.
            Return Model.SystemConfiguration.Current.EbtCardNumberLength
        End Get
    End Property

    Friend Property CardIssuanceVM As CardIssuanceVM

    Public ReadOnly Property CardHolderName() As String
        Get
            Return CardIssuanceVM.CardHolderName
        End Get
    End Property

    Public ReadOnly Property OldCardNumber() As String
        Get
            Return CardIssuanceVM.CardNumber
        End Get
    End Property

    Private m_DeactivationReasons As IList(Of Lookup.DeactivateReason) = Nothing
    Public ReadOnly Property DeactivationReasons() As IList(Of Lookup.DeactivateReason)
        Get
            ' Loads the active reasons on the first get and caches them; If() evaluates the lookup
            ' only while the cache is still Nothing.
            m_DeactivationReasons = If(m_DeactivationReasons, Lookup.LookupBase.EnsureActiveLookups(ConfigurationVM.DeactivateReason))
            Return m_DeactivationReasons
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            ' Each get builds a new RelayCommand bound to ReplaceCardSave.
            Return New Tormevo.Clinic.ViewModel.RelayCommand(AddressOf ReplaceCardSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New Tormevo.Clinic.ViewModel.RelayCommand(AddressOf Cancel)
        End Get
    End Property

    Private Sub ReplaceCardSave()

        ' Clears all errors first so errors from an earlier attempt do not linger once a field has
        ' been corrected.
        ClearAllValidationErrors()

        ' Both validators run before IsValid is checked, so errors for both fields are reported
        ' together.
        EBTCardValidation.ValidateCardNumber(Me, New PropertyChangedEventArgs("NewCardNumber"), NewCardNumber)
        EBTCardValidation.ValidateReplacementReason(Me, New PropertyChangedEventArgs("SelectedDeactivateReason"), SelectedDeactivateReason)

        If IsValid Then
            RaiseEvent SaveButtonPressed()
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub Cancel()

        If (Me.PageIsDirty = True AndAlso Me.PageIsReadOnly = False) Then
            ShowMessage()
        Else
            ShowPopup = False
        End If

    End Sub

    Private Sub ShowMessage()
        ShowMessageBox(StringTable.GeneralCancelMessage,
                           "Confirm Save",
                           MessageBoxButton.YesNoCancel,
                           MessageBoxImage.Exclamation,
                           AddressOf OnCancelConfirmation,
                           False)
    End Sub

    ''' <summary>
    ''' "Yes" goes through the normal save path, so failed validation keeps the popup open with the
    ''' error summary. "No" closes the popup without saving. Any other result, such as Cancel,
    ''' leaves the popup as it is.
    ''' </summary>
    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        If (Param.Result = MessageBoxResult.Yes) Then
            ReplaceCardSave()
        ElseIf (Param.Result = MessageBoxResult.No) Then
            ' We may need to disable controls on the calling page here because we are not
            ' leaving the page and don't want them accessible to the user
            ShowPopup = False
        End If
    End Sub

End Class
