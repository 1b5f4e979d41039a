' Edits one dashboard link. Values are copied from a NavDashboardItem, or a blank link starts as
' an external command. The user picks a navigation module, and that module's permissions become
' the choices for AppPermissionVM. Setters for edited fields set the inherited PageIsDirty flag
' only on a real change. Save checks every rule, then raises SaveButtonPressed for the owner to
' read these properties; nothing here writes back to DashboardItem. Cancel asks for confirmation
' when there are unsaved edits, sending Yes to save and No to discard, which closes the popup and
' raises UpdatePageIsDirty.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input

Public Class EditDashboardLink : Inherits ViewModelBase

#Region "Fields"
  Public DashboardItem As Model.NavDashboardItem
  Private m_NavModule As Lookup.NavModule
  Private m_ShowPopup As Boolean
  Private m_Description As String
  Private m_DisplayOrder As Integer?
  Private m_ToolTip As String
  Private m_ExternalNavCommand As String
  Private m_AppPermissionVM As AppPermissionVM
  Private m_ExternalNavigationLink As Uri
  Private m_IsExternalNavCommand As Boolean
  Private m_PreviewExternalLink As Boolean
  Private m_AllAppPermissions As IList(Of Model.AppPermission)
  Private m_AppPermissions As ObservableCollection(Of AppPermissionVM)
  Private m_NavModules As List(Of Lookup.NavModule)
#End Region

#Region "Events"

  Public Event SaveButtonPressed()
  Public Event UpdatePageIsDirty()

#End Region

#Region "Constructor"

  ''' <summary>
  ''' Copies the item's values into backing fields, bypassing the setters so loading does not mark
  ''' the page dirty; m_AllAppPermissions must be assigned before SelectedNavModule because that
  ''' setter filters it.
  ''' </summary>
  Public Sub New(ByVal Item As Model.NavDashboardItem, ByVal AppPermissions As IList(Of Model.AppPermission))
    Me.DashboardItem = Item
    Me.m_Description = Me.DashboardItem.Title
    Me.m_DisplayOrder = Me.DashboardItem.DisplayOrder
    Me.m_ToolTip = Me.DashboardItem.Tooltip
    Me.m_IsExternalNavCommand = Me.DashboardItem.IsExternalCommand
    Me.m_ExternalNavCommand = Me.DashboardItem.ExternalNavCommand
    Me.m_AllAppPermissions = AppPermissions


    ' SingleOrDefault gives Nothing when no module has the permission's NavModuleID and throws if
    ' more than one does.
    If Me.DashboardItem.AppPermission IsNot Nothing Then
      'assign nav module
      Me.SelectedNavModule = Me.NavModules.Where(Function(_Item) _Item.ID = DashboardItem.AppPermission.NavModuleID).SingleOrDefault

      ' Looked up in the list the module setter just built, so the selection is an instance from
      ' the bound list; assigning the field skips the dirty flag.
      m_AppPermissionVM = AppPermissionsByModule.Where(Function(x) x.ID = Me.DashboardItem.AppPermission.ID).FirstOrDefault

    Else
      'This is an unsecured link
      Me.SelectedNavModule = Me.NavModules(0)
    End If

  End Sub

  ''' <summary>
  ''' Starts a new link with no module selected, so AppPermissionsByModule stays Nothing until the
  ''' user picks one.
  ''' </summary>
  Public Sub New()
    m_IsExternalNavCommand = True
    ListenforErrorChanges = True
    Dim x As New Model.AppPermission
    m_AllAppPermissions = x.GetAllAppPermissions
  End Sub

#End Region

#Region "Public Methods"

#End Region

#Region "Properties"


  ''' <summary>
  ''' Built once: index 0 is an unsecured entry made from a new NavModule whose ID is never
  ''' assigned, followed by the configured modules; later changes to ConfigurationVM.NavModules are
  ''' not picked up.
  ''' </summary>
  Public ReadOnly Property NavModules() As List(Of Lookup.NavModule)
    Get
      If m_NavModules Is Nothing Then
        Dim unsecuredModule = New Model.Lookup.NavModule
        unsecuredModule.Name = "None- unsecured link"

        m_NavModules = New List(Of Lookup.NavModule)
        m_NavModules.Add(New Lookup.NavModule(unsecuredModule))
        m_NavModules.AddRange(ConfigurationVM.NavModules.ToList())
      End If

      Return m_NavModules
    End Get
  End Property

  Public Property AppPermissionsByModule() As ObservableCollection(Of AppPermissionVM)
    Get
      Return m_AppPermissions
    End Get
    Set(ByVal value As ObservableCollection(Of AppPermissionVM))
      m_AppPermissions = value
      RaisePropertyChanged("AppPermissionsByModule")
    End Set
  End Property


#End Region

#Region "Properties (With Validation)"

  Public Property Description() As String
    Get
      Return m_Description
    End Get
    Set(ByVal value As String)
      ' Errors for this field are cleared on any edit, so a message from the last save disappears
      ' as soon as the user types.
      ClearValidationErrors("Description")
      ' VB string comparison treats Nothing and empty as equal, so changing Nothing to empty does
      ' not mark the page dirty.
      If m_Description <> value Then PageIsDirty = True
      m_Description = value
      RaisePropertyChanged("Description")
    End Set
  End Property

  Public Property DisplayOrder() As Integer?
    Get
      Return m_DisplayOrder
    End Get
    Set(ByVal value As Integer?)
      ClearValidationErrors("DisplayOrder")
      ' Nullable.Equals treats Nothing as a value, so changes to or from Nothing also mark
      ' the page dirty.
      If Not Nullable.Equals(m_DisplayOrder, value) Then PageIsDirty = True
      m_DisplayOrder = value
      RaisePropertyChanged("DisplayOrder")
    End Set
  End Property

  Public Property ToolTip() As String
    Get
      Return m_ToolTip
    End Get
    Set(ByVal value As String)
      If m_ToolTip <> value Then PageIsDirty = True
      m_ToolTip = value
      RaisePropertyChanged("ToolTip")
    End Set
  End Property

  Public Property ExternalNavCommand() As String
    Get
      Return m_ExternalNavCommand
    End Get
    Set(ByVal value As String)
      If m_ExternalNavCommand <> value Then PageIsDirty = True
      m_ExternalNavCommand = value
      ClearValidationErrors("ExternalNavCommand")
      RaisePropertyChanged("ExternalNavCommand")
    End Set
  End Property

  Public Property IsExternalNavCommand() As Boolean
    Get
      Return m_IsExternalNavCommand
    End Get
    Set(ByVal value As Boolean)
      ' Unlike the text fields, toggling this does not set PageIsDirty.
      m_IsExternalNavCommand = value
      RaisePropertyChanged("IsExternalNavCommand")
    End Set
  End Property

  Public Property AppPermissionVM() As AppPermissionVM
    Get
      Return m_AppPermissionVM
    End Get
    Set(ByVal value As AppPermissionVM)
      ' Compares references, so picking a different instance with the same ID still marks the page
      ' dirty.
      If Not m_AppPermissionVM Is value Then PageIsDirty = True
      m_AppPermissionVM = value
      If value IsNot Nothing Then
        Me.AppPermissionID = value.ID
      Else
        Me.AppPermissionID = Nothing
      End If
      RaisePropertyChanged("AppPermissionVM")

    End Set

  End Property

  Public Property AppPermissionID As Integer?

#End Region

#Region "Read Only Properties"

  Public Property SelectedNavModule() As Lookup.NavModule
    Get
      Return Me.m_NavModule
    End Get
    Set(ByVal value As Lookup.NavModule)
      ' Changing module replaces the permission list but neither clears AppPermissionVM nor sets
      ' PageIsDirty.
      m_NavModule = value
      ' Nothing or an ID of 0 leaves no permissions to choose.
      If value IsNot Nothing AndAlso value.ID <> 0 Then
        'Set PermissionsByModule ObservableMemberCollection from the selected App Modules
        AppPermissionsByModule = New ObservableCollection(Of AppPermissionVM)(m_AllAppPermissions.Where(Function(x) x.NavModuleID.Value = value.ID).Select(Function(x) New AppPermissionVM(x)))

        For Each item As AppPermissionVM In AppPermissionsByModule
          If item.AppPermissionParentID IsNot Nothing Then
            ' A child is shown with its parent's description: Description Edit with parent Orders
            ' gives Edit (Orders); a parent from another module gives Edit () because
            ' FirstOrDefault returns Nothing and & treats it as empty.
            item.Name = item.Description & " (" & AppPermissionsByModule.Where(Function(Parent) Parent.ID = item.AppPermissionParentID).Select(Function(Parent) Parent.Description).FirstOrDefault & ")"
          Else
            item.Name = item.Description
          End If
        Next
      Else
        AppPermissionsByModule = Nothing
      End If

      RaisePropertyChanged("SelectedNavModule")
    End Set
  End Property


  Public ReadOnly Property IsDeletable() As Boolean
    Get
      'Ok to compare base object variables here direct access.
      Return Me.DashboardItem.IsDeletable
    End Get
  End Property

Property ShowPopup() As Boolean
  Get
    Return m_ShowPopup
  End Get
  Set(ByVal value As Boolean)
    m_ShowPopup = value
    RaisePropertyChanged("ShowPopup")
  End Set
End Property

#End Region

#Region "Write Only"

  Property PreviewExternalLink() As Boolean
    Get
      Return m_PreviewExternalLink
    End Get
    Set(ByVal value As Boolean)
      m_PreviewExternalLink = value
      RaisePropertyChanged("PreviewExternalLink")
    End Set
  End Property

#End Region

#Region "Virtual Property"


#End Region

#Region "Model Property"

  Public Property ExternalNavigationLink() As Uri
    Get
      Return Me.m_ExternalNavigationLink
    End Get
    Set(ByVal value As Uri)
      m_ExternalNavigationLink = value
      RaisePropertyChanged("ExternalNavigationLink")
    End Set
  End Property
#End Region

#Region "Commands"

  Public ReadOnly Property BPSaveCommand() As ICommand
    Get
      Return New RelayCommand(AddressOf OnDashboardLinkSave)
    End Get
  End Property

  Public ReadOnly Property BPCancelCommand() As ICommand
    Get
      Return New RelayCommand(AddressOf OnDashboardLinkCancel)
    End Get
  End Property

  Public ReadOnly Property PreviewExternalLinkCommand() As ICommand
    Get
      Return New RelayCommand(AddressOf OnPreviewExternalLinkCommand, Function() Not PageIsReadOnly)
    End Get
  End Property

#End Region

#Region "Command Methods"

  Private Sub OnDashboardLinkSave(ByVal param As Object)

    ' Starts from an empty error list and checks every rule before deciding, so all failures show
    ' together.
    ClearAllValidationErrors()
    If String.IsNullOrEmpty(m_Description) Then
      AddValidationError("Description", StringTable.Dashboard.ValidationErrorMessages.TitleRequired, MessageType.Erratum)
      RaisePropertyChanged("Description")
    End If
    If Me.DisplayOrder Is Nothing Then
      AddValidationError("DisplayOrder", StringTable.Dashboard.ValidationErrorMessages.DisplayOrderRequired, MessageType.Erratum)
      RaisePropertyChanged("DisplayOrder")
    End If


    If Me.IsExternalNavCommand Then
      ' Checked only for external links; Absolute rejects relative text even when it is otherwise
      ' well formed.
      If String.IsNullOrEmpty(m_ExternalNavCommand) OrElse Not Uri.IsWellFormedUriString(Me.ExternalNavCommand, UriKind.Absolute) Then
        AddValidationError("ExternalNavCommand", StringTable.Dashboard.ValidationErrorMessages.ExternalNavigationLinkRequired, MessageType.Erratum)
        RaisePropertyChanged("ExternalNavCommand")
      End If
    End If

    ' On failure the popup stays open with the summary; on success SaveButtonPressed is raised
    ' while PageIsDirty is still True, and only then is the flag cleared and the popup closed.
    If IsValid = False Then
      IsValidationErrorSummaryVisible = True
    Else
      RaiseEvent SaveButtonPressed()
      PageIsDirty = False
      ShowPopup = False
    End If

  End Sub

  Private Sub OnPreviewExternalLinkCommand(ByVal obj As Object)
    ClearValidationErrors("ExternalNavCommand")
    ' The same check comes before New Uri, so the constructor gets only strings already judged
    ' well formed and absolute.
    If Uri.IsWellFormedUriString(Me.ExternalNavCommand, UriKind.Absolute) Then

      PreviewExternalLink = True
      ExternalNavigationLink = New Uri(Me.ExternalNavCommand)
    Else
      PreviewExternalLink = False
      ExternalNavigationLink = Nothing
      AddValidationError("ExternalNavCommand", StringTable.Dashboard.ValidationErrorMessages.ExternalNavigationLinkRequired, MessageType.Erratum)
      IsValidationErrorSummaryVisible = Not IsValid
      RaisePropertyChanged("ExternalNavCommand")
    End If
  End Sub

  Private Sub OnDashboardLinkCancel(ByVal param As Object)

    ' Without unsaved edits, or on a read-only page, it skips the dialog and acts as if No were
    ' chosen.
    If PageIsDirty AndAlso Not PageIsReadOnly Then
      PreviewExternalLink = False
      ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnMessageBoxClosed, False)
    Else
      OnMessageBoxClosed(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
    End If
  End Sub

  Private Sub OnMessageBoxClosed(ByVal e As MessageBoxButtonPressedEventArgs)
    ' Any other result, such as Cancel, leaves the editor open with its edits.
    If e.Result = MessageBoxResult.No Then
      ClearAllValidationErrors()
      PageIsDirty = False
      ShowPopup = False
      RaiseEvent UpdatePageIsDirty()

    ElseIf e.Result = MessageBoxResult.Yes Then
      ' Yes saves; if validation fails the popup stays open with the error summary.
      OnDashboardLinkSave(Nothing)
    End If
  End Sub

#End Region

End Class
