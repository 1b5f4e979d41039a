Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' Screen that confirms overriding the payment of one redeemed food item: the user picks the
''' override reason and enters the total payment for the item, and Save keeps the override (the item
''' is then paid that amount). Cancel goes back without saving.
''' </summary>
Public Class EBTPaymentOverrideConfirmation
    Inherits ViewModelBase

    ''' <summary>
    ''' The item whose payment is overridden; Save writes the new total back onto its PaidAmount.
    ''' </summary>
    Private ReadOnly m_EBTRedemptionTransactionDetail As EBTRedemptionTransactionDetail
    Private m_SelectedOverridePaymentReason As Model.Lookup.FIOverridePaymentReason
    Private m_TotalPayment As Decimal?

    Public Sub New(EBTRedemptionTransactionDetail As EBTRedemptionTransactionDetail)
        MyBase.New()
        m_EBTRedemptionTransactionDetail = EBTRedemptionTransactionDetail
        ' The total starts at the item's current paid amount, so saving without editing keeps that
        ' amount; the constructor neither marks the page dirty nor validates.
        m_TotalPayment = EBTRedemptionTransactionDetail.PaidAmount
    End Sub

    Public ReadOnly Property EBTRedemptionTransactionDetail As EBTRedemptionTransactionDetail
        Get
            Return m_EBTRedemptionTransactionDetail
        End Get
    End Property

    ''' <summary>The active override reasons, in display order.</summary>
    Public ReadOnly Property OverridePaymentReasons As IList(Of Model.Lookup.FIOverridePaymentReason)
        Get
            ' A missing configured list is read as empty, and each read filters and sorts it into
            ' a new list.
            Return If(Configuration.Current.FIOverridePaymentReasons, New List(Of Model.Lookup.FIOverridePaymentReason)).Where(Function(_R) _R.IsActive).OrderBy(Function(_R) _R.DisplayOrder).ToList()
        End Get
    End Property

    Public Property SelectedOverridePaymentReason As Model.Lookup.FIOverridePaymentReason
        Get
            Return m_SelectedOverridePaymentReason
        End Get
        Set(value As Model.Lookup.FIOverridePaymentReason)
            m_SelectedOverridePaymentReason = value
            ' Any assignment, even of the same reason, marks the page dirty and revalidates only
            ' this property.
            PageIsDirty = True
            Validate("SelectedOverridePaymentReason")
            RaisePropertyChanged("SelectedOverridePaymentReason")
        End Set
    End Property

    Public Property TotalPayment As Decimal?
        Get
            Return m_TotalPayment
        End Get
        Set(value As Decimal?)
            ' Like the reason, every assignment marks the page dirty and rechecks only
            ' TotalPayment.
            m_TotalPayment = value
            PageIsDirty = True
            Validate("TotalPayment")
            RaisePropertyChanged("TotalPayment")
        End Set
    End Property

    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Save)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)
        End Get
    End Property

    Private Sub Validate(PropertyName As String)
        ' The property's old errors are cleared first, so a corrected value loses its message; a
        ' name not matched below is only cleared.
        ClearValidationErrors(PropertyName)
        Select Case PropertyName
            Case "SelectedOverridePaymentReason"
                If m_SelectedOverridePaymentReason Is Nothing Then AddValidationError(PropertyName, StringTable.EBT.EBTRedemptionOverride.ValidationErrorMessages.OverridePaymentReasonRequired)
            Case "TotalPayment"
                If Not m_TotalPayment.HasValue Then AddValidationError(PropertyName, StringTable.EBT.EBTRedemptionOverride.ValidationErrorMessages.TotalPaymentRequired)
        End Select
    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        ' Both fields are checked even if never touched, so saving an empty form shows both
        ' required messages.
        Validate("SelectedOverridePaymentReason")
        Validate("TotalPayment")
        IsValidationErrorSummaryVisible = Not IsValid
    End Sub

    ''' <summary>Saves the override of the item's payment with the reason and total payment, then goes back.</summary>
    Private Sub Save()
        CheckPreSaveValidation()
        ' Past this check both required checks have passed, which the reads of the reason's ID and
        ' the total's Value below rely on.
        If Not IsValid Then Return
        Dim _Override As New EBTRedemptionOverride With {.EBTRedemptionTransactionDetailID = m_EBTRedemptionTransactionDetail.ID,
                                                          .FIOverridePaymentReasonID = m_SelectedOverridePaymentReason.ID,
                                                          .TotalPayment = m_TotalPayment.Value,
                                                          .OverrideDate = TormevoDate.Today}
        ' The override record is saved before the item's amount changes; if this call throws, the
        ' item keeps its old amount and the screen stays open.
        _Override.Save()
        m_EBTRedemptionTransactionDetail.PaidAmount = m_TotalPayment.Value
        ' Cleared because the changes are now stored, before the screen is left.
        PageIsDirty = False
        PostStatusMessage(StringTable.EBT.EBTRedemptionOverride.InformationMessages.EBTOverrideSavedSuccessfully)
        ' Going back reuses Cancel, after the success message has been posted.
        Cancel()
    End Sub

    Private Sub Cancel()
        ' Publishes a navigate-back event with no payload; nothing is saved or reset here.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

End Class
