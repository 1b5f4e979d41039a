' Backs the manufacturer maintenance screen. On construction, whenever IsAll is set, and on
' Refresh, Initialize reloads every Manufacturer from the model into a new observable collection
' of ManufacturerVM wrappers and then raises a change for Manufacturers. The add and edit commands
' each build a fresh AddOrEditManufacturerPopup that is given this view model and the shared
' MessageBoxVM, set PopupTitle, show the popup and notify the view. Both commands are enabled only
' while SecurityManager.HasUpdateAccess(60090, True) returns true. Cancel publishes a
' navigate-back event.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class CreateAndMaintainManufacturer
    Inherits ViewModelBase

#Region "Properties and Backing Variables"
    Private m_Manufacturers As ObservableCollection(Of ManufacturerVM)
    Private m_SelectedManufacturer As ManufacturerVM
    Private m_AddOrEditManufacturerPopup As AddOrEditManufacturerPopup
    Private m_PopupTitle As String
    Private m_IsAll As Boolean
    ''' <summary>
    ''' Created once per view model. New assigns it to the inherited MessageBoxVM property, and the
    ''' add and edit popups are then given that property.
    ''' </summary>
    Private m_MessageBoxVM As MessageBoxVM = New MessageBoxVM()

    Public Sub New()
        ' Initialize
        MyBase.New()
        Me.MessageBoxVM = m_MessageBoxVM
        Initialize()
    End Sub

    ''' <summary>
    ''' The setter raises no notification. Initialize writes the backing field directly and raises
    ''' "Manufacturers" itself once the collection is filled.
    ''' </summary>
    Public Property Manufacturers As ObservableCollection(Of ManufacturerVM)
        Get
            Return m_Manufacturers
        End Get
        Set(ByVal value As ObservableCollection(Of ManufacturerVM))
            m_Manufacturers = value
        End Set
    End Property


    Public Property SelectedManufacturer() As ManufacturerVM
        Get
            Return Me.m_SelectedManufacturer
        End Get
        Set(value As ManufacturerVM)
            m_SelectedManufacturer = value
            RaisePropertyChanged("SelectedManufacturer")
        End Set
    End Property

    Public Property AddOrEditManufacturerPopup As AddOrEditManufacturerPopup
        Get
            Return m_AddOrEditManufacturerPopup
        End Get
        Set(value As AddOrEditManufacturerPopup)
            m_AddOrEditManufacturerPopup = value
        End Set
    End Property

    Public Property PopupTitle As String
        Get
            Return m_PopupTitle
        End Get
        Set(value As String)
            m_PopupTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Initialize never reads the flag, so setting either True or False reloads the whole list. The
    ''' "IsAll" notification is raised only after the reload.
    ''' </summary>
    Public Property IsAll() As Boolean
        Get
            Return Me.m_IsAll
        End Get
        Set(value As Boolean)
            m_IsAll = value
            Initialize()
            RaisePropertyChanged("IsAll")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Each call replaces the collection object instead of refilling it. Bindings pick up the new
    ''' object only through the "Manufacturers" notification raised at the end. An empty result from
    ''' GetAllManufacturers leaves an empty collection.
    ''' </summary>
    Private Sub Initialize()
        'Set help link
        Me.HelpLink = Help.Maintain_Manufacturer

        ' Initialize observable collection
        m_Manufacturers = New ObservableCollection(Of ManufacturerVM)

        ' Retrieve list
        Dim _Manufacturers As List(Of Manufacturer) = Manufacturer.GetAllManufacturers()

        For Each _Manufacturer As Manufacturer In _Manufacturers
            Dim _ManufacturerVM As New ManufacturerVM(_Manufacturer)
            m_Manufacturers.Add(_ManufacturerVM)
        Next

        RaisePropertyChanged("Manufacturers")
    End Sub

    ''' <summary>
    ''' Clearing first empties the old collection for anyone still holding that reference.
    ''' Initialize then swaps in a new one.
    ''' </summary>
    Public Sub Refresh()
        m_Manufacturers.Clear()
        Initialize()
    End Sub


#Region "Commands"

#Region "Add New Type"

    Public ReadOnly Property AddNewTypeCommand() As ICommand
        Get
            ' A new RelayCommand is built on every read of this property. The same access check
            ' guards both add and edit.
            Return New RelayCommand(AddressOf OnAddNewTypeCommand, Function(param) SecurityManager.HasUpdateAccess(60090, True))
        End Get
    End Property

    Private Sub OnAddNewTypeCommand(ByVal NavigateTo As Object)
        Me.PopupTitle = "Add New Manufacturer"
        ' Create Instance of Add/Edit Popup
        Me.AddOrEditManufacturerPopup = New AddOrEditManufacturerPopup(True, Me)
        Me.AddOrEditManufacturerPopup.MessageBoxVM = Me.MessageBoxVM

        'Set private variables to properties
        Me.AddOrEditManufacturerPopup.ShowPopup = True
        ' Only the add path sets CreatedBy and resets PageIsDirty. The edit path leaves both as
        ' the popup's constructor sets them.
        Me.AddOrEditManufacturerPopup.CreatedBy = ProductTypeBoolValue.User.StringValue
        Me.AddOrEditManufacturerPopup.PageIsDirty = False

        ' One call raises both property names, so the view rebinds to the new popup and its title
        ' together.
        RaisePropertyChanged("AddOrEditManufacturerPopup", "PopupTitle")
    End Sub

    Public ReadOnly Property EditManufacturerCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditManufacturerCommand, Function(param) SecurityManager.HasUpdateAccess(60090, True))
        End Get
    End Property

    Private Sub OnEditManufacturerCommand(ByVal NavigateTo As Object)
        Me.PopupTitle = "Edit Manufacturer"
        ' Create Instance of Add/Edit Popup
        Me.AddOrEditManufacturerPopup = New AddOrEditManufacturerPopup(False, Me)
        Me.AddOrEditManufacturerPopup.MessageBoxVM = Me.MessageBoxVM

        'Set private variables to properties
        Me.AddOrEditManufacturerPopup.ShowPopup = True

        RaisePropertyChanged("AddOrEditManufacturerPopup", "PopupTitle")
    End Sub

#End Region

#Region "Cancel Command"

    Public ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelCommand)
        End Get
    End Property

    Private Sub OnCancelCommand(ByVal NavigateTo As Object)
        ' Publishes the navigate-back event with no payload. No screen state is reset before
        ' leaving.
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

#End Region


End Class
