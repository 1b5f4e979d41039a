' View model for the violation definition list. It loads definitions from the model layer, wraps
' each one, marks it editable only when it is not in use, and sorts the rows by display id. The
' show-all flag and the selected id live in shared fields, so a new instance can restore the
' filter and the selection of an earlier one. Edit and New publish a navigation event carrying a
' detail view model. Delete asks for confirmation in a message box and soft-deletes the definition
' on Ok.
Imports System.Collections.ObjectModel
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Profile
Imports Tormevo.Utility
Imports Tormevo.Utility.Interfaces

Public Class ViolationDefinitions
  Inherits ViewModelBase
  Implements INotShowVendorHeader

#Region "Constructors"

  Public Sub New()
    Me.New(True)
  End Sub

  ''' <summary>
  ''' Passing False keeps the shared filter and selected id from an earlier instance, so the list
  ''' reopens as it was left. Both values must be reset before InitializeProperties runs, or
  ''' PopulateViolationList would restore an old selection.
  ''' </summary>
  Public Sub New(ResetSelected As Boolean)
    If ResetSelected Then
      IsShowAllChecked = False
      Me.SelectedID = Nothing
    End If
    Me.HelpLink = Help.Violation_Definitions
    InitializeProperties()
    Me.MessageBoxVM = New MessageBoxVM()
  End Sub

#End Region

#Region "Properties"

  Private m_ViolationList As ObservableCollection(Of Violation)
  Public Property ViolationList As ObservableCollection(Of Violation)
    Get
      Return m_ViolationList
    End Get
    Set(ByVal value As ObservableCollection(Of Violation))
      m_ViolationList = value
      RaisePropertyChanged("ViolationList")
    End Set
  End Property

  Private m_SelectedViolation As Violation
  Public Property SelectedViolation As Violation
    Get
      Return m_SelectedViolation
    End Get
    Set(ByVal value As Violation)
      ' Only the backing field of SelectedID is updated here, so no SelectedID change is raised.
      ' An id of zero or less clears it, so an unsaved definition is never remembered.
      m_SelectedViolation = value
      RaisePropertyChanged("SelectedViolation")
      If (m_SelectedViolation IsNot Nothing AndAlso m_SelectedViolation.ID > 0) Then
        m_SelectedID = m_SelectedViolation.ID
      Else
        m_SelectedID = Nothing
      End If
    End Set
  End Property

  Private m_ShowPopup As Boolean = False
  Public Property ShowPopup As Boolean
    Get
      Return m_ShowPopup
    End Get
    Set(ByVal value As Boolean)
      m_ShowPopup = value
      RaisePropertyChanged("ShowPopup")
    End Set
  End Property

  Private m_IsPageLoading As Boolean
  Public Property IsPageLoading() As Boolean
    Get
      Return m_IsPageLoading
    End Get
    Set(ByVal value As Boolean)
      If m_IsPageLoading <> value Then
        m_IsPageLoading = value
        RaisePropertyChanged("IsPageLoading")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The field is shared, so the filter survives when this view model is recreated.
  ''' </summary>
  Shared m_IsShowAllChecked As Boolean
  Public Property IsShowAllChecked() As Boolean
    Get
      Return m_IsShowAllChecked
    End Get
    Set(ByVal value As Boolean)
      If m_IsShowAllChecked <> value Then
        m_IsShowAllChecked = value
        RaisePropertyChanged("IsShowAllChecked")
        ' The field is assigned before this call, so the reload already uses the new filter value.
        PopulateViolationList()
        ' Sorting moves every row out of the bound grid and back, which clears its selection,
        ' so the row restored by the reload is selected again afterwards.
        Dim selected As Violation = Me.SelectedViolation
        DefaultSortViolationList()
        Me.SelectedViolation = selected
      End If
    End Set
  End Property

  ''' <summary>
  ''' The field is shared with every instance, and PopulateViolationList uses it to pick the row to
  ''' reselect after a reload.
  ''' </summary>
  Shared m_SelectedID As Integer?
  Public Property SelectedID As Integer?
    Get
      Return m_SelectedID
    End Get
    Set(ByVal value As Integer?)
      m_SelectedID = value
      RaisePropertyChanged("SelectedID")
    End Set
  End Property

#End Region

#Region "Commands"

  Public ReadOnly Property EditCommand As System.Windows.Input.ICommand
    Get
      ' A new command is built on every read. Edit checks its own secured action, while New and
      ' Delete use ViolationDefinitions_CanExecute.
      Return New RelayCommand(AddressOf OnEdit, Function(value) SecurityManager.HasAccess(SecurityActionList.SecuredAction.Vendor_ViolationEdit_EditViolationDefinition))
    End Get
  End Property

  Public ReadOnly Property NewCommand As System.Windows.Input.ICommand
    Get
      Return New RelayCommand(AddressOf OnNew, AddressOf ViolationDefinitions_CanExecute)
    End Get
  End Property

  Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
    Get
      Return New RelayCommand(AddressOf OnCancel)
    End Get
  End Property

  Public ReadOnly Property DeleteCommand As System.Windows.Input.ICommand
    Get
      Return New RelayCommand(AddressOf OnDeleteCommand, AddressOf Me.ViolationDefinitions_CanExecute)
    End Get
  End Property

#End Region

#Region "Private Methods"

  Private Sub InitializeProperties()
    PopulateViolationList()
    DefaultSortViolationList()
  End Sub

  Private Sub PopulateViolationList()
    Try
      ' The Finally block clears the loading flag even if a model call throws.
      Me.IsPageLoading = True
      'Reset ViolationList
      Dim ViolationList As New ObservableCollection(Of Violation)
      Dim ViolationTempList As List(Of Tormevo.Model.Violation)
      If IsShowAllChecked = True Then
        ViolationTempList = Tormevo.Model.Violation.GetAllViolations()
      Else
        ViolationTempList = Tormevo.Model.Violation.GetViolations()
      End If
      For Each dbViolation In ViolationTempList
        Dim Violation As Violation = New Violation(dbViolation)
        ' A definition that is already in use is marked not editable, and OnDeleteCommand uses
        ' this flag to choose its message.
        Violation.IsViolationEditable = Not (Tormevo.Model.Violation.GetIsViolationUsed(dbViolation.ID))
        ViolationList.Add(Violation)
      Next
      Dim FilteredList As Violation

      Me.ViolationList = ViolationList
      FilteredList = Nothing
      ' The selection is restored by id. For example, if the remembered id is 7 and a row with ID
      ' 7 was loaded, that row is selected. If no such row exists, for instance because the filter
      ' hides it, the remembered id is cleared.
      If m_SelectedID.IsNotEmpty AndAlso ViolationList IsNot Nothing Then
        FilteredList = ViolationList.Where(Function(row) row.ID = m_SelectedID).FirstOrDefault
        If FilteredList IsNot Nothing Then
          Me.SelectedViolation = FilteredList
        End If
      End If

      If FilteredList Is Nothing Then
        Me.SelectedID = Nothing
      Else
        Me.SelectedViolation = FilteredList
      End If
    Finally
      Me.IsPageLoading = False
    End Try
  End Sub
  Private Sub DefaultSortViolationList()
    ' Order By buffers and sorts the rows on the first pass, so the loop can change the
    ' collection. Each row is removed and appended in sorted order, which leaves the same bound
    ' collection sorted. For example, B, A becomes B, A again after A moves, then A, B after B
    ' moves.
    For Each Item In (From _Item As Violation In ViolationList Order By _Item.IdDisplay)
      ViolationList.Remove(Item)
      ViolationList.Add(Item)
    Next
  End Sub

  Private Sub OnEdit(ByVal value As Object)
    ' The edit view opens the current selection; the command parameter is ignored.
    EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent)().Publish(New NavMgrNavigationPayload() With {.View = "ViolationDefinition", .ViewModel = New ViolationDefinition(Me.SelectedViolation)})
  End Sub

  Private Sub OnNew(ByVal value As Object)
    Dim newViolationModel As New Tormevo.Model.Violation
    Dim violation As New Violation(newViolationModel)
    EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent)().Publish(New NavMgrNavigationPayload() With {.View = "ViolationDefinition", .ViewModel = New ViolationDefinition(violation)})
  End Sub

  Private Sub OnCancel(ByVal value As Object)
    EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
  End Sub

  Private Sub OnDeleteCommand(ByVal value As Object)
    ' A parameter that is not a Violation makes CType throw, while Nothing does nothing.
    Dim violation As Violation = CType(value, Violation)
    If (violation IsNot Nothing) Then
      If (violation.IsViolationEditable) Then
        ' The violation is handed back to the callback as PassedParameter.
        ShowMessageBox(StringTable.VendorViolation.PromptMessages.DeleteViolationConfirmation, "Delete Existing Violation Definition", MessageBoxButton.OkCancel, MessageBoxImage.Information, violation, AddressOf OnDeleteViolationMessageBoxOkCancel, False, False)
      Else
        ' A definition in use cannot be deleted, so the user only sees a notice, and DoNothing
        ' receives the button press.
        ShowMessageBox(StringTable.VendorViolation.PromptMessages.DeleteAssessedViolation, "Delete Assessed Violation Definition", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf DoNothing, False)
      End If
    End If
  End Sub

  Public Sub DoNothing(Param As MessageBoxButtonPressedEventArgs)

  End Sub

  Public Sub OnDeleteViolationMessageBoxOkCancel(ByVal Param As MessageBoxButtonPressedEventArgs)
    If (Param.Result = MessageBoxResult.Ok) Then
      If (Param.PassedParameter IsNot Nothing) Then
        Dim violationToDelete As Violation = CType(Param.PassedParameter, Violation)
        ' Unsaved rows, with an ID of zero or less, are not sent to the model.
        If violationToDelete.ID > 0 Then
          Tormevo.Model.Violation.SoftDeleteViolation(violationToDelete.ID)
          PostStatusMessage(StringTable.VendorViolation.InformationalMessages.DeleteSuccess, StatusMessageTypeEnum.Informational)
          ' The row is removed from the bound list instead of reloading it. First throws if no row
          ' has that id.
          Dim foundViolationToDelete As Violation = (From listedViolation In Me.ViolationList Where listedViolation.ID = violationToDelete.ID).First
          Me.ViolationList.Remove(foundViolationToDelete)
        End If
      End If
    End If
  End Sub

  Private Function ViolationDefinitions_CanExecute(ByVal sender As Object) As Boolean
    ' New and Delete are disabled whenever the security manager reports this setting as read-only.
    Return Not (SecurityManager.IsReadOnly(20018, False))
  End Function

  Private Sub Validate(ByVal propertyName As String)

  End Sub

    Public Overrides Sub CheckPreSaveValidation()

    End Sub


    ''' <summary>
    ''' The base class's errors are returned unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors() As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            Return MyBase.ValidationErrors
        End Get
    End Property
#End Region

End Class
