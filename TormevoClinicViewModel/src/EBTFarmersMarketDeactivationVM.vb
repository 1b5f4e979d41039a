' View model for a popup that deactivates a farmers market card. It reads card details from the
' issuance passed to the constructor and records the chosen reason on a separate deactivation
' record. The OK command validates only the reason and raises OKCommand when it passes, leaving
' the deactivation itself to whoever handles the event. Cancel closes the popup by setting
' IsCustomContentOpen to False, but when there are unsaved edits on an editable page it first asks
' for confirmation. Answering Yes to that prompt runs the same validation and event path as OK.
Imports Tormevo.Utilities

Public Class EBTFarmersMarketDeactivationVM : Inherits ViewModelBase

    Dim m_CardIssuance As Model.FarmersMarketCardIssuance
    Dim m_DeactivateReason As Lookup.DeactivateReason
    ''' <summary>
    ''' Created up front because the DeactivateReason setter writes the selected reason model into
    ''' this record.
    ''' </summary>
    Dim m_CardDeactivation As New Model.FarmersMarketCardDeactivation
    Dim m_IsCustomContentOpen As Boolean
    ''' <summary>
    ''' Raised only after the reason passes validation, so a handler can assume a reason is set.
    ''' </summary>
    Public Event OKCommand()
    ''' <summary>
    ''' Stays Nothing until the first read of DeactivationReasons fills it.
    ''' </summary>
    Dim m_DeactivationReasons As IList(Of Lookup.DeactivateReason) = Nothing
    ''' <summary>
    ''' The selected issuance becomes the record that CardNumber, CardHolderName and CardIssuance
    ''' read from.
    ''' </summary>
    Public Sub New(SelectedCardHolder As Model.FarmersMarketCardIssuance)
        MyBase.New
        m_CardIssuance = New Model.FarmersMarketCardIssuance
        m_CardIssuance = SelectedCardHolder
    End Sub

    Public Property CardNumber As String
        Get
            Return m_CardIssuance.InventoryTransaction.Item.WICSerialNumber
        End Get
        Set(ByVal value As String)
            m_CardDeactivation.InventoryTransaction.Item.WICSerialNumber = value
        End Set
    End Property

    Public Property CardIssuance() As Model.FarmersMarketCardIssuance
        Get
            Return m_CardIssuance
        End Get
        Set(ByVal value As Model.FarmersMarketCardIssuance)
            m_CardIssuance = value
        End Set
    End Property


    Public Property CardHolderName As String
        Get
            Return m_CardIssuance.CardHolderName
        End Get
        Set(ByVal value As String)
            m_CardIssuance.CardHolderName = value
        End Set
    End Property

    Public ReadOnly Property DeactivationReasons As IList(Of Lookup.DeactivateReason)
        Get
            ' The If coalesce loads the active lookups only once; later reads return the cached
            ' list without asking ConfigurationVM again.
            m_DeactivationReasons = If(m_DeactivationReasons, Lookup.LookupBase.EnsureActiveLookups(Of Lookup.DeactivateReason)(ConfigurationVM.DeactivateReason))
            Return m_DeactivationReasons
        End Get
    End Property

    Public Property DeactivateReason() As Lookup.DeactivateReason
        Get
            Return m_DeactivateReason
        End Get
        Set(ByVal value As Lookup.DeactivateReason)
            ' Clears the old error for this property before the new value is stored, so a fixed
            ' selection no longer shows the earlier error message.
            ClearValidationErrors("DeactivateReason")
            m_DeactivateReason = value
            PageIsDirty = True
            ' Clearing the selection also clears the reason on the deactivation record instead of
            ' leaving the previous model there.
            m_CardDeactivation.DeactivateReason = If(value IsNot Nothing, value.DeactivateReasonModel, Nothing)
            RaisePropertyChanged("DeactivateReason")
        End Set
    End Property

    Public Property IsCustomContentOpen() As Boolean
        Get
            Return m_IsCustomContentOpen
        End Get
        Set(ByVal value As Boolean)
            m_IsCustomContentOpen = value
            RaisePropertyChanged("IsCustomContentOpen")
        End Set
    End Property

    Public ReadOnly Property DeactivationPopupCommand As System.Windows.Input.ICommand
        Get
            ' CanExecute follows PageIsReadOnly, so the OK button is disabled on a read-only page.
            Return New RelayCommand(AddressOf OnDeactivation, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            ' No CanExecute is given, so Cancel stays enabled on read-only pages too.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnDeactivation(ByVal param As Object)
        ' Only the reason is validated here, and IsValid then reports the base class's error
        ' state.
        Me.Validate("DeactivateReason")
        If Me.IsValid Then
            Me.IsValidationErrorSummaryVisible = False
            RaiseEvent OKCommand()
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnCancel(ByVal Obj As Object)
        ' The prompt appears only when there are edits and the page is editable; otherwise the
        ' popup closes at once.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage,
                           "Confirm Save",
                           MessageBoxButton.YesNoCancel,
                           MessageBoxImage.Exclamation,
                           AddressOf OnCancelConfirmation,
                           False)
        Else
            IsCustomContentOpen = False
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' Yes goes through the full OK path, so an invalid reason shows the error summary and the
        ' popup stays open. Cancel matches neither branch, so nothing changes.
        If Param.Result = MessageBoxResult.Yes Then
            OnDeactivation(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            IsCustomContentOpen = False
        End If
    End Sub

    ''' <summary>
    ''' Shadows hides the base Validate. Any property name other than DeactivateReason is ignored.
    ''' </summary>
    Private Shadows Sub Validate(ByVal propertyName As String)
        If String.Equals(propertyName, "DeactivateReason") Then
            EBTCardValidation.ValidateDeactivationReason(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName), DeactivateReason)
        End If
    End Sub

End Class
