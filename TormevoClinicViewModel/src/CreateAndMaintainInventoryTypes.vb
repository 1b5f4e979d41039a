' View model for a screen that lists inventory types and opens a popup to add or edit one. The
' constructor shares one message box view model and calls Initialize. Initialize rebuilds
' InventoryTypes from Model.ProductType.GetProductTypesByStatus, filtered by IsAll, and turns each
' boolean flag into a display string. Changing IsAll or calling Refresh reloads the list. The add
' and edit commands require update access to the BA module and build an
' AddOrEditInventoryTypePopup that receives this instance and the shared message box, while cancel
' publishes a navigate-back event.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Framework

Partial Public Class CreateAndMaintainInventoryType
    Inherits ViewModelBase

    Public Sub New()
        ' The field initializer has already created m_MessageBoxVM by this point, so the base
        ' property gets a real instance before Initialize runs.
        MessageBoxVM = m_MessageBoxVM
        Initialize()
    End Sub

#Region "Private Fields"
    Dim m_InventoryTypes As ObservableCollection(Of InventoryTypesVM)
    Dim m_SelectedInventoryType As InventoryTypesVM
    Dim m_AddOrEditInventoryTypePopup As AddOrEditInventoryTypePopup
    Dim m_PopupTitle As String
    Dim m_IsAll As Boolean

    ''' <summary>
    ''' This one message box instance is shared by the screen and by each popup it opens.
    ''' </summary>
    Dim m_MessageBoxVM As New MessageBoxVM
#End Region

#Region "Public Properties"


    ''' <summary>
    ''' The setter raises no change notification; Initialize writes the field directly and raises
    ''' InventoryTypes itself.
    ''' </summary>
    Public Property InventoryTypes() As ObservableCollection(Of InventoryTypesVM)
        Get
            Return m_InventoryTypes
        End Get
        Set(ByVal Value As ObservableCollection(Of InventoryTypesVM))
            m_InventoryTypes = Value
        End Set
    End Property

    Public Property SelectedInventoryType() As InventoryTypesVM
        Get
            Return m_SelectedInventoryType
        End Get
        Set(ByVal Value As InventoryTypesVM)
            m_SelectedInventoryType = Value
            RaisePropertyChanged("SelectedInventoryType")
        End Set
    End Property

    Public Property AddOrEditInventoryTypePopup() As AddOrEditInventoryTypePopup
        Get
            Return m_AddOrEditInventoryTypePopup
        End Get
        Set(ByVal Value As AddOrEditInventoryTypePopup)
            m_AddOrEditInventoryTypePopup = Value
        End Set
    End Property

    Public Property PopupTitle() As String
        Get
            Return m_PopupTitle
        End Get
        Set(ByVal Value As String)
            m_PopupTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' The list is reloaded before IsAll is announced, so anything reacting to IsAll already sees
    ''' the refreshed collection.
    ''' </summary>
    Public Property IsAll() As Boolean
        Get
            Return m_IsAll
        End Get
        Set(value As Boolean)
            m_IsAll = value
            Initialize()
            RaisePropertyChanged("IsAll")
        End Set
    End Property
#End Region

#Region "Private Methods"
    Private Sub Initialize()

        Dim productTypes As List(Of Model.ProductType)

        ' Each call creates a new collection instead of reusing the old one, so bound views only
        ' update through the notification raised after the loop.
        m_InventoryTypes = New ObservableCollection(Of InventoryTypesVM)

        ' During construction m_IsAll is still False by default, so the first load passes False.
        If IsAll Then
            productTypes = Model.ProductType.GetProductTypesByStatus(True)

        Else
            productTypes = Model.ProductType.GetProductTypesByStatus(False)

        End If

        For Each productTypeItem As Model.ProductType In productTypes
            ' Each flag maps to a pair of display strings: IsSystem gives System or User, IsActive
            ' gives Active or Inactive, and the other flags give Yes or No. For example, CanExpire
            ' True sets IsProductExpirable to Yes.StringValue.
            Dim inv = New InventoryTypesVM With
               {.ID = productTypeItem.ID,
                .DisplayOrder = productTypeItem.DisplayOrder,
                .TypeID = productTypeItem.TypeIdentifier,
                .TypeName = productTypeItem.Name,
                .IsSystemDefined = If(productTypeItem.IsSystem, ProductTypeBoolValue.System.StringValue, ProductTypeBoolValue.User.StringValue),
                .IsActivated = If(productTypeItem.IsActive, ProductTypeBoolValue.Active.StringValue, ProductTypeBoolValue.Inactive.StringValue),
                .IsProductExpirable = If(productTypeItem.CanExpire, ProductTypeBoolValue.Yes.StringValue, ProductTypeBoolValue.No.StringValue),
                .IsSerialized = If(productTypeItem.IsSerialized, ProductTypeBoolValue.Yes.StringValue, ProductTypeBoolValue.No.StringValue),
                .IsMaintenanceRequired = If(productTypeItem.IsMaintenanceRequired, ProductTypeBoolValue.Yes.StringValue, ProductTypeBoolValue.No.StringValue),
                .IsReOrderThresholdRequired = If(productTypeItem.IsReorderThresholdRequired, ProductTypeBoolValue.Yes.StringValue, ProductTypeBoolValue.No.StringValue),
                .IsIssueToWicParticipant = If(productTypeItem.IsIssueToWicParticipant, ProductTypeBoolValue.Yes.StringValue, ProductTypeBoolValue.No.StringValue),
                .IsBreastPump = If(productTypeItem.IsBreastPump, ProductTypeBoolValue.Yes.StringValue, ProductTypeBoolValue.No.StringValue),
                .IsBreastPumpSupplies = If(productTypeItem.IsBreastPumpSupplies, ProductTypeBoolValue.Yes.StringValue, ProductTypeBoolValue.No.StringValue),
                .Notes = productTypeItem.Notes}
            m_InventoryTypes.Add(inv)
        Next


        RaisePropertyChanged("InventoryTypes")


        ' update the help link to point to the create and maintain page
        HelpLink = Help.Maintain_Inventory_Types
    End Sub

#End Region

    Public Sub Refresh()
        ' The old collection is emptied before Initialize replaces it, so any holder of the old
        ' reference ends up with an empty list.
        m_InventoryTypes.Clear()
        Initialize()
    End Sub

#Region "Commands"
    Public ReadOnly Property AddNewTypeCommand() As ICommand
        Get
            ' Every read of the property returns a new RelayCommand, and its CanExecute checks
            ' update access to the BA module each time it is queried.
            Return New RelayCommand(AddressOf OnAddNewTypeCommand, Function(param) SecurityManager.HasUpdateAccess(SecurityModules.BA, True))
        End Get
    End Property

    Private Sub OnAddNewTypeCommand(NavigateTo As [Object])
        m_PopupTitle = "Add New Inventory Type"
        ' True selects add mode, and passing Me gives the popup a reference back to this view
        ' model.
        m_AddOrEditInventoryTypePopup = New AddOrEditInventoryTypePopup(True, Me)
        m_AddOrEditInventoryTypePopup.MessageBoxVM = Me.MessageBoxVM
        m_AddOrEditInventoryTypePopup.ShowPopup = True
        ' A new type starts with its active toggle hidden, marked as user-defined, created by
        ' User, and not dirty.
        m_AddOrEditInventoryTypePopup.IsActiveVisible = False
        m_AddOrEditInventoryTypePopup.IsSystemDefined = False
        m_AddOrEditInventoryTypePopup.CreatedBy = ProductTypeBoolValue.User.StringValue
        m_AddOrEditInventoryTypePopup.PageIsDirty = False
        ' The backing fields are set directly rather than through the setters, so both names are
        ' raised together here.
        RaisePropertyChanged("AddOrEditInventoryTypePopup", "PopupTitle")

    End Sub

    Public ReadOnly Property EditTypeCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditTypeCommand, Function(param) SecurityManager.HasUpdateAccess(SecurityModules.BA, True))
        End Get
    End Property

    Private Sub OnEditTypeCommand(NavigateTo As [Object])
        m_PopupTitle = "Edit Inventory Type"
        ' False selects edit mode; unlike add, this leaves the system flag, creator and dirty
        ' state untouched and shows the active toggle.
        m_AddOrEditInventoryTypePopup = New AddOrEditInventoryTypePopup(False, Me)
        m_AddOrEditInventoryTypePopup.MessageBoxVM = Me.MessageBoxVM
        m_AddOrEditInventoryTypePopup.ShowPopup = True
        m_AddOrEditInventoryTypePopup.IsActiveVisible = True
        RaisePropertyChanged("AddOrEditInventoryTypePopup", "PopupTitle")

    End Sub

    Public ReadOnly Property CancelCommand() As ICommand
        Get
            ' No CanExecute is given, so cancel is not gated by security.
            Return New RelayCommand(AddressOf OnCancelCommand)
        End Get
    End Property

    Private Sub OnCancelCommand(NavigateTo As [Object])
        ' The event is published with a Nothing payload, and navigation is left to subscribers of
        ' NavigationManagerNavigateBackEvent.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub
#End Region
End Class

''' <summary>
''' Row model for the grid; flags are stored as ready-made display strings, and these
''' auto-properties raise no change notification.
''' </summary>
Public Class InventoryTypesVM
    Inherits ViewModelBase

    Public Property ID As Integer
    Public Property TypeID As String
    Public Property TypeName As String
    Public Property DisplayOrder As Integer
    Public Property IsSystemDefined As String
    Public Property IsSerialized As String
    Public Property IsMaintenanceRequired As String
    Public Property IsReOrderThresholdRequired As String
    Public Property IsIssueToWicParticipant As String
    Public Property IsActivated As String
    Public Property IsProductExpirable As String
    Public Property IsBreastPump As String
    Public Property IsBreastPumpSupplies As String
    Public Property Notes As String

End Class
