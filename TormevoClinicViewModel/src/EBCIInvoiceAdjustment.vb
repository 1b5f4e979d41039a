' Collects an amount and a reason for adjusting a state agency invoice in a popup, and tracks
' unsaved edits so that cancelling can ask for confirmation. Changing Amount validates it at once.
' Only Amount is checked. The save command validates again. When the input is valid it closes the
' popup and raises CancelAdjustment for the subscriber. SaveAdjustment copies the entered values
' into the held model object and persists it.
Imports Tormevo.Model

Public Class EBCIInvoiceAdjustment
    Inherits ViewModelBase
    Private m_Amount As Nullable(Of Decimal)
    Private m_Reason As String
    ''' <summary>
    ''' One model instance is created per view model, and every SaveAdjustment call overwrites its
    ''' fields before saving it.
    ''' </summary>
    Private m_StateAgencyInvoiceAdjustment As StateAgencyInvoiceAdjustment = New StateAgencyInvoiceAdjustment
    Private m_ShowPopup As Boolean

#Region "ViewModel Properties"

    Public Property Reason() As String
        Get
            Return m_Reason
        End Get
        Set(ByVal value As String)
            m_Reason = value
            ' Marking the page dirty makes a later cancel ask for confirmation. Reason is not
            ' validated, so there is no revalidation here.
            PageIsDirty = True
            RaisePropertyChanged("Reason")
        End Set
    End Property

    Public Property Amount() As Nullable(Of Decimal)
        Get
            Return m_Amount
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            m_Amount = value
            PageIsDirty = True
            ' Errors are cleared before validating so a stale error does not linger. For example,
            ' setting Nothing adds AmountRequired, and then setting 12.50 removes it without
            ' adding a new one.
            ClearAllValidationErrors()
            Validate()
            RaisePropertyChanged("Amount")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Amount must have a value, because Amount.Value throws InvalidOperationException on Nothing.
    ''' AdjustmentDate is stamped with the day of the save, not the day of entry.
    ''' </summary>
    Public Sub SaveAdjustment(ByVal StateAgencyInvoiceID As Integer)
        m_StateAgencyInvoiceAdjustment.StateAgencyInvoiceID = StateAgencyInvoiceID
        m_StateAgencyInvoiceAdjustment.Amount = Amount.Value
        m_StateAgencyInvoiceAdjustment.Reason = Reason
        m_StateAgencyInvoiceAdjustment.AdjustmentDate = Tormevo.Model.TormevoDate.Today
        m_StateAgencyInvoiceAdjustment.SaveAdjustment()
    End Sub


#Region "Commands"
    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built on each read. Its can-execute depends only on update
            ' access to state agency invoices.
            Return New RelayCommand(AddressOf OnSaveAdjustment, AddressOf CanEditStateAgencyInvoice)

        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get

            Return New RelayCommand(AddressOf OnCancelAdjustment)

        End Get
    End Property

    Private Sub OnSaveAdjustment(ByVal NavigateTo As Object)
        ' When the input is valid, the popup closes, the dirty flag is reset and CancelAdjustment
        ' tells the subscriber. When it is invalid, the popup stays open and the error summary is
        ' shown.
        ClearAllValidationErrors()
        Validate()
        If IsValid Then
            ShowPopup = False
            PageIsDirty = False
            RaiseEvent CancelAdjustment()
        Else
            ShowValidationErrorSummaryPopup = True
        End If
    End Sub

    Private Sub OnCancelAdjustment(ByVal NavigateTo As Object)
        ' A clean page closes at once, with no prompt.
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            ShowPopup = False
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' Yes goes through the save path, so an invalid amount shows the error summary instead of
        ' closing. Cancel matches neither branch, so the popup stays open with its dirty flag and
        ' errors intact.
        If Param.Result = MessageBoxResult.Yes Then
            ' If user chooses yes then save everything and close the popup
            OnSaveAdjustment(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            'Remove all Error and close.
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            ShowPopup = False
        End If

    End Sub
#End Region

#Region "Validation"
    Private Sub Validate()
        ' The summary is hidden before rechecking, so it reappears only through a failed save.
        IsValidationErrorSummaryVisible = False
        RaisePropertyChanged("Amount")

        If Not Amount.HasValue Then
            AddValidationError("Amount", StringTable.Finance.EBCI.ValidationMessages.AmountRequired, MessageType.Erratum)
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Raised without arguments, only after a successful validation, whether from the save command
    ''' or from Yes in the cancel prompt.
    ''' </summary>
    Public Event CancelAdjustment()

    ''' <summary>
    ''' An adjustment can be saved by users with update access to the state agency invoices.
    ''' </summary>
    Private Function CanEditStateAgencyInvoice(ByVal Parameter As Object) As Boolean
        Return SecurityManager.HasUpdateAccess(SystemModules.ManageStateAgencyInvoices, True)
    End Function


End Class
