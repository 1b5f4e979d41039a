' Backs a popup for editing one bank draw-down row. The constructor copies the row's requested,
' transferred and adjusted amounts and its comments into editable properties, while the date,
' starting balance and estimate are read straight from the row. Edits mark the page dirty, and
' edits to the transferred and adjustment amounts also notify EndingBalance, which is recomputed
' on each read. Save hides the popup and raises ONSaveButtonPressed for a listener to act on, and
' the edited values stay on this object. Cancel closes at once when nothing changed and otherwise
' asks for confirmation first.
Imports System.Windows

Public Class BankDrawDownFundsPopUp
    Inherits ViewModelBase

    Private m_BankTransferRow As BankTransferVM
    Private m_ShowPopup As Boolean
    Private m_RequestedAmount As Decimal?
    Private m_AcutalTransferredAmount As Decimal?
    Private m_AdjAmount As Decimal?
    Private m_EndingBalance As Decimal
    Private m_EstimatedAmount As Decimal
    Private m_BankTransferDate As Date
    Private m_StartingBalanceAmount As Decimal
    Private m_Comments As String

    Public ReadOnly Property EndingBalance As Decimal
        Get
            ' Missing amounts count as zero. For example, a starting balance of 1000, a
            ' transferred amount of 250.50 and an adjustment of 10 give 1000 - 250.50 + 10 =
            ' 759.50, rounded to two decimals.
            Return Math.Round(StartingBalanceAmount - If(AcutalTransferredAmount.HasValue, AcutalTransferredAmount.Value, 0D) + If(AdjAmount.HasValue, AdjAmount.Value, 0D), 2)
        End Get
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property BankTransferDate As Date
        Get
            Return m_BankTransferRow.BankTransferDate
        End Get
    End Property

    Public ReadOnly Property StartingBalanceAmount As Decimal
        Get
            Return m_BankTransferRow.StartingBalanceAmount
        End Get
    End Property

    Public ReadOnly Property EstimatedAmount As Decimal
        Get
            Return m_BankTransferRow.EstimatedAmount
        End Get
    End Property

    Public Property BankReqAmount As Decimal?
        Get
            Return m_RequestedAmount
        End Get
        Set(value As Decimal?)
            m_RequestedAmount = value
            PageIsDirty = True
            RaisePropertyChanged("BankReqAmount")
        End Set
    End Property

    Public Property AcutalTransferredAmount As Decimal?
        Get
            Return m_AcutalTransferredAmount
        End Get
        Set(value As Decimal?)
            m_AcutalTransferredAmount = value
            PageIsDirty = True
            ' EndingBalance depends on this value, so its change is announced too; the
            ' BankReqAmount setter does not announce it because the balance ignores the requested
            ' amount.
            RaisePropertyChanged("AcutalTransferredAmount", "EndingBalance")
        End Set
    End Property

    Public Property AdjAmount As Decimal?
        Get
            Return m_AdjAmount
        End Get
        Set(value As Decimal?)
            m_AdjAmount = value
            PageIsDirty = True
            RaisePropertyChanged("AdjAmount", "EndingBalance")
        End Set
    End Property

    Public Property Comments As String
        Get
            Return m_Comments
        End Get
        Set(value As String)
            m_Comments = value
            PageIsDirty = True
            RaisePropertyChanged("Comments")
        End Set
    End Property

    Public ReadOnly Property OnSaveAdjustmentCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property OnCancelAdjustmentCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Runs the same cancel path as OnCancelAdjustmentCommand, giving a second point to bind to.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public Sub New(ByVal bankTransferVM As BankTransferVM)
        m_BankTransferRow = bankTransferVM
        BankReqAmount = m_BankTransferRow.RequestedAmount
        AcutalTransferredAmount = m_BankTransferRow.TransferredAmount
        AdjAmount = m_BankTransferRow.AdjustedBalanceAmount
        Comments = m_BankTransferRow.Comments
        ' Each property setter above sets PageIsDirty, so the flag is cleared last; otherwise a
        ' popup opened without edits would prompt on cancel.
        PageIsDirty = False
    End Sub

    Private Sub OnSave(ByVal e As Object)
        ' The popup is hidden before the event is raised, so handlers already see ShowPopup as
        ' False.
        ShowPopup = False
        RaiseEvent ONSaveButtonPressed()
    End Sub

    Public Event ONSaveButtonPressed()
    Private Sub OnCancel(ByVal e As Object)
        ' Every edit setter sets the dirty flag without comparing values, so assigning an
        ' unchanged amount again still triggers the prompt.
        If PageIsDirty Then
            ShowMessage()
        Else
            ShowPopup = False
        End If
    End Sub

    Private Sub ShowMessage()
        ShowMessageBox(StringTable.Appointment.Templates.CommunicationType.PromptMessages.CancelMessage, "Confirm Cancel", System.Windows.MessageBoxButton.YesNo,
                       System.Windows.MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
    End Sub
    Private Sub OnCancelConfirmation(Param As MessageBoxButtonPressedEventArgs)
        ' Only Yes closes the popup; No leaves it open with the edits kept.
        If (Param.Result = MessageBoxResult.Yes) Then
            ShowPopup = False
        ElseIf (Param.Result = MessageBoxResult.No) Then
        End If
    End Sub

End Class
