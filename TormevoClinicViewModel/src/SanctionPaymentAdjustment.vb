''' <summary>
''' Drives a popup for recording a payment adjustment against one sanction. The constructor copies
''' display values from a sanction detail, stores the sanction type and a save callback, and opens
''' the popup in a clean state. Setting the reason or the amount marks the page dirty and
''' revalidates that field. Save revalidates both fields and, if they pass, hands a new
''' SanctionToPayment to the callback before closing. Cancel closes at once when the page is clean;
''' otherwise it asks the user whether to save, discard or keep editing.
''' </summary>
Public Class SanctionPaymentAdjustment
    Inherits ViewModelBase

    Friend Sub New(detail As ViewModel.SanctionPayment.SanctionDetail, sanctionType As Model.Sanction.SanctionType, saveCallback As Action(Of Model.SanctionToPayment))
        Me.SanctionID = detail.ID
        Me.Name = detail.Name
        Me.CaseNumber = detail.CaseNumber
        ' Shows AlternateID when it has text, otherwise the numeric ID; for example, ID 42 with an
        ' empty AlternateID displays "42".
        Me.ID = If(String.IsNullOrEmpty(detail.AlternateID), detail.ID.ToString, detail.AlternateID)
        Me.SanctionType = sanctionType
        Me.SaveCallback = saveCallback
        ' Starting clean lets OnCancel close the popup without a prompt if nothing was changed.
        Me.PageIsDirty = False
        Me.ShowPopup = True
    End Sub
    Private Property SanctionID As Integer
    Private Property SaveCallback As Action(Of Model.SanctionToPayment)
    Private Property SanctionType As Model.Sanction.SanctionType

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property


    Public ReadOnly Property Header As String
        Get
            Return Me.SanctionType.ToString + " Info"
        End Get
    End Property

    Private m_ID As String
    Public Property ID As String
        Get
            Return m_ID
        End Get
        Private Set(ByVal value As String)
            m_ID = value
        End Set
    End Property

    Private m_Name As String
    Public Property Name As String
        Get
            Return m_Name
        End Get
        Private Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Private m_CaseNumber As String
    Public Property CaseNumber As String
        Get
            Return m_CaseNumber
        End Get
        Private Set(ByVal value As String)
            m_CaseNumber = value
        End Set
    End Property


    Private m_AdjustmentReasons As Dictionary(Of Integer, String)
    Public ReadOnly Property AdjustmentReasons As Dictionary(Of Integer, String)
        Get
            If m_AdjustmentReasons Is Nothing Then
                ' Built once on first read and then cached, so later configuration changes are not
                ' picked up; duplicate IDs in the source would make ToDictionary throw.
                m_AdjustmentReasons = Model.Configuration.Current.SanctionTransactionTypes _
                    .ToDictionary(Function(o) o.ID, Function(o) o.Name)
            End If
            Return m_AdjustmentReasons
        End Get
    End Property

    Private m_AdjustmentAmount As Decimal
    Public Property AdjustmentAmount As Decimal
        Get
            Return m_AdjustmentAmount
        End Get
        Set(ByVal value As Decimal)
            m_AdjustmentAmount = value
            Me.PageIsDirty = True
            ' Validating on each change keeps the error summary in step with the current input.
            Me.Validate("AdjustmentAmount")
        End Set
    End Property

    Private m_SelectedAdjustmentReason As Integer
    Public Property SelectedAdjustmentReason As Integer
        Get
            Return m_SelectedAdjustmentReason
        End Get
        Set(ByVal value As Integer)
            m_SelectedAdjustmentReason = value
            Me.PageIsDirty = True
            Me.Validate("SelectedAdjustmentReason")
        End Set
    End Property

    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            ' Save is also public, so callers can trigger the same validate-and-callback path
            ' without going through the command.
            Return New RelayCommand(Sub(o) Me.Save())
        End Get
    End Property

    Private Sub OnCancel()
        If (PageIsDirty) Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf CancelConfirmation, False)
        Else
            Me.ShowPopup = False
        End If
    End Sub

    Private Sub CancelConfirmation(e As MessageBoxButtonPressedEventArgs)
        ' No discards edits and errors and closes the popup; Yes runs Save, which leaves the popup
        ' open if validation fails; Cancel keeps the user editing.
        If (e.Result = MessageBoxResult.No) Then
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            Me.ShowPopup = False
        ElseIf (e.Result = MessageBoxResult.Yes) Then
            Save()
        End If
    End Sub

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(o) OnCancel())
        End Get
    End Property

    Public Sub Save()
        If Validate() Then
            ' AdjustmentDate is stamped when Save runs, not when the popup opened.
            Me.SaveCallback.Invoke(New Tormevo.Model.SanctionToPayment With
            {
                .SanctionID = Me.SanctionID,
                .lkSanctionTransactionTypeID = Me.SelectedAdjustmentReason,
                .AdjustmentAmount = Me.AdjustmentAmount,
                .AdjustmentDate = Model.TormevoDateTime.Now
            })
            ' These run only after the callback returns, so an exception from the callback leaves
            ' the popup open and dirty.
            PageIsDirty = False
            Me.ShowPopup = False
        End If
    End Sub

    Private Function Validate() As Boolean
        ' Both fields are checked so that errors for a field the user never touched surface before
        ' IsValid is read.
        Me.Validate("SelectedAdjustmentReason")
        Me.Validate("AdjustmentAmount")
        Return Me.IsValid
    End Function

    Private Sub Validate(propertyName As String)
        ClearValidationErrors(propertyName)
        Select Case propertyName
            Case "SelectedAdjustmentReason"
                ' The default value of 0 fails, so a reason must be chosen explicitly.
                If (Me.SelectedAdjustmentReason <= 0) Then AddValidationError(propertyName, StringTable.Finance.SanctionPayment.ValidationErrorMessages.SelectedAdjustmentReason, MessageType.Erratum)
            Case "AdjustmentAmount"
                ' Only zero is rejected; a negative amount such as -25.00 passes, as does any
                ' positive value.
                If Me.AdjustmentAmount = 0 Then AddValidationError(propertyName, StringTable.Finance.SanctionPayment.ValidationErrorMessages.AdjustmentAmount, MessageType.Erratum)
        End Select

        ' After each field check, the summary is shown while IsValid is false and hidden once it
        ' turns true.
        Me.IsValidationErrorSummaryVisible = Not Me.IsValid

    End Sub

End Class
