' Backs a card deactivation popup for a selected card issuance. The user picks a reason from a
' lookup list, and that choice is copied into a separate CardDeactivation object. OK validates the
' reason and raises OKCommand only when it is valid, so listeners do the actual work. Cancel asks
' for confirmation when there are unsaved edits on an editable page. Otherwise it closes the
' overlay by clearing IsCustomContentOpen.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model

Public Class EBTDeactivationVM
  Inherits ViewModelBase


#Region "Member Variables"

  Dim m_CardIssuance As CardIssuance
  Dim m_DeactivateReason As Lookup.DeactivateReason
  ''' <summary>
  ''' Created with the view model. It receives the chosen reason's model through the
  ''' DeactivateReason setter.
  ''' </summary>
  Dim m_CardDeactivation As New CardDeactivation
  Dim m_IsCustomContentOpen As Boolean

#End Region
  Public Event OKCommand()
#Region "Constructors"


  Public Sub New(SelectedCardHolder As CardIssuance)
    m_CardIssuance = New CardIssuance()
    m_CardIssuance = SelectedCardHolder
  End Sub


#End Region

  Private m_DeactivationReasons As IList(Of Lookup.DeactivateReason) = Nothing

#Region "Properties"

  Public Property CardNumber As String
    Get
      Return m_CardIssuance.InventoryTransaction.Item.WICSerialNumber
    End Get
    Set
      m_CardDeactivation.InventoryTransaction.Item.WICSerialNumber = Value
    End Set
  End Property
  Public Property CardIssuance As CardIssuance
    Get
      Return m_CardIssuance
    End Get
    Set
      m_CardIssuance = Value
    End Set
  End Property

  Public Property CardHolderName As String
    Get
      Return m_CardIssuance.CardHolderName
    End Get
    Set
      m_CardIssuance.CardHolderName = Value
    End Set
  End Property

  Public ReadOnly Property DeactivationReasons As IList(Of Lookup.DeactivateReason)
    Get
      ' Loaded on first read, then served from the cache. Later changes to the lookup source are
      ' not picked up.
      m_DeactivationReasons = If(m_DeactivationReasons, Lookup.LookupBase.EnsureActiveLookups(Of Lookup.DeactivateReason)(ConfigurationVM.DeactivateReason))
      Return m_DeactivationReasons
    End Get
  End Property

  Public Property DeactivateReason As Lookup.DeactivateReason
    Get
      Return m_DeactivateReason
    End Get
    Set(value As Lookup.DeactivateReason)
      ' Old errors for this property are cleared before the new value is stored, so a fixed
      ' selection does not keep showing a stale error. Setting PageIsDirty makes Cancel ask for
      ' confirmation. A Nothing selection also clears the reason on m_CardDeactivation.
      ClearValidationErrors("DeactivateReason")
      m_DeactivateReason = value
      PageIsDirty = True
      m_CardDeactivation.DeactivateReason = If(value IsNot Nothing, value.DeactivateReasonModel, Nothing)
      RaisePropertyChanged("DeactivateReason")
    End Set
  End Property
  ''' <summary>
  ''' Property used to track state of grayout layer for native control 
  ''' </summary>
  ''' <value>True if custom content layer containing native cust is open</value>
  ''' <returns>Boolean</returns>
  ''' <remarks>Controls NativeCustomControlContent property of MainView</remarks>
  Public Property IsCustomContentOpen() As Boolean
    Get
      Return m_IsCustomContentOpen
    End Get
    Set(ByVal value As Boolean)
      m_IsCustomContentOpen = value
      RaisePropertyChanged("IsCustomContentOpen")
    End Set
  End Property

#End Region

#Region "Commands"
  Public ReadOnly Property DeactivationPopupCommand As ICommand
    Get
      ' A new command is built on each read. It is enabled only while the page is not read-only.
      Return New RelayCommand(AddressOf OnDeactivation, AddressOf OnDeactivationEnabled)
    End Get
  End Property

  Public ReadOnly Property BPCancelCommand As ICommand
    Get
      Return New RelayCommand(AddressOf OnCancel)
    End Get
  End Property

#End Region

#Region "Command Actions"

  Private Sub OnDeactivation(param As Object)
    ' Validation must run before IsValid is checked, because it fills in the errors that IsValid
    ' reflects. The summary is hidden on success and shown on failure.
    Me.Validate("DeactivateReason")
    If Me.IsValid Then
      Me.IsValidationErrorSummaryVisible = False
      RaiseEvent OKCommand()
    Else
      Me.IsValidationErrorSummaryVisible = True
    End If
  End Sub

  Private Sub OnCancel(Obj As Object)
    ' A read-only page or an unchanged selection closes the popup without a prompt.
    If PageIsDirty AndAlso PageIsReadOnly = False Then
      '  Initiates generic message handler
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

  Private Sub OnCancelConfirmation(Param As MessageBoxButtonPressedEventArgs)
    ' Yes runs the same validate-then-raise path as OK, so an invalid reason keeps the popup open.
    ' No discards the changes and closes. Cancel leaves everything as it is.
    If Param.Result = MessageBoxResult.Yes Then
      OnDeactivation(Nothing)
    ElseIf Param.Result = MessageBoxResult.No Then
      IsCustomContentOpen = False
    End If
  End Sub

#End Region

#Region "Methods"

  Private Sub Validate(propertyName As String)
    If (String.Equals(propertyName, "DeactivateReason")) Then
      ' Only "DeactivateReason" is checked; any other property name does nothing.
      EBTCardValidation.ValidateDeactivationReason(Me, New PropertyChangedEventArgs(propertyName), DeactivateReason)
    End If
  End Sub

    Private Function OnDeactivationEnabled(x As Object) As Boolean
        Return Not PageIsReadOnly
    End Function

#End Region

End Class
