' Backs an asset maintenance page: the partial AssetMaintenance class loads the assets for the
' user's current clinic, local agency or state agency, and exposes them as a full or filtered
' list. It also opens AssetDetails objects for creating and editing assets. Each AssetDetails
' raises OnAssetUpdated after a save, and the page handlers then either add a new AssetVM or copy
' the saved values into the matching one. After either change they raise change notices for both
' lists. AssetVM wraps one Model.Asset and passes each property through to it, adding display
' strings and a date-based status.
Imports System.Linq
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Windows.Input

''' <summary>
''' View Model for the Asset Maintenance page.
''' </summary>
''' 

Partial Public Class AssetMaintenance
    Inherits ViewModelBase

    Public Property Assets As ObservableCollection(Of AssetVM)
        Get
            Return m_Assets
        End Get
        Set(ByVal value As ObservableCollection(Of AssetVM))
            m_Assets = value
        End Set
    End Property

    ''' <summary>
    ''' A new collection is built on every read, so bindings only see changes when "ShowAssets" is
    ''' raised. When ShowAll is false, only assets whose Status equals "Enabled" are kept.
    ''' </summary>
    Public ReadOnly Property ShowAssets As ObservableCollection(Of AssetVM)
        Get
            If ShowAll Then
                Return New ObservableCollection(Of AssetVM)(From _ShowAsset In m_Assets Select _ShowAsset)
            Else
                Return New ObservableCollection(Of AssetVM)(From _ShowAsset In m_Assets Where _ShowAsset.Status = "Enabled" Select _ShowAsset)
            End If
        End Get
    End Property

    Private m_AssetName As String
    Private m_AssetDescription As String
    Private m_IsEnabled As Boolean
    Private m_EditAssetDetails As AssetDetails

    Private m_Assets As ObservableCollection(Of AssetVM)
    Private m_ShowPopup As Boolean = False
    Private m_SelectedIndex As Integer = 0
    Private m_SelectedAsset As AssetVM
    Private m_CreateAssetDetails As AssetDetails

    ''' <summary>
    '''  Gets or sets SelectedIndex property.
    ''' </summary>

    Public Property SelectedIndex As Integer
        Get
            Return m_SelectedIndex
        End Get
        Set(ByVal value As Integer)
            m_SelectedIndex = value
            RaisePropertyChanged("SelectedIndex")
        End Set
    End Property

    ''' <summary>
    '''  Gets or sets SelectedAsset property.
    ''' </summary>

    Public Property SelectedAsset As AssetVM
        Get
            Return m_SelectedAsset
        End Get
        Set(ByVal value As AssetVM)
            m_SelectedAsset = value
            RaisePropertyChanged("SelectedAsset")
        End Set
    End Property

    Public Property CreateAssetDetails As AssetDetails
        Get
            Return m_CreateAssetDetails
        End Get
        Set(ByVal value As AssetDetails)
            m_CreateAssetDetails = value
            RaisePropertyChanged("CreateAssetDetails")
        End Set
    End Property

    Public Property EditAssetDetails As AssetDetails
        Get
            Return m_EditAssetDetails
        End Get
        Set(ByVal value As AssetDetails)
            m_EditAssetDetails = value
            RaisePropertyChanged("EditAssetDetails")
        End Set
    End Property

    Private m_ShowAll As Boolean

    Public Property ShowAll As Boolean
        Get
            Return m_ShowAll
        End Get
        Set(ByVal value As Boolean)
            m_ShowAll = value
            ' Raising "ShowAssets" along with "ShowAll" makes the bound list re-read the getter
            ' and apply or drop the filter.
            RaisePropertyChanged("ShowAll", "ShowAssets")
        End Set
    End Property


    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            ' The page's own errors are combined with those of the create form, so one summary
            ' covers both.
            Dim _Errors = MyBase.ValidationErrors
            If Not CreateAssetDetails Is Nothing Then
                _Errors = _Errors.Concat(CreateAssetDetails.ValidationErrors)
            End If

            ' The summary flag is set here when there is at least one error; this getter does not
            ' clear it.
            If _Errors.Count > 0 Then
                Me.IsValidationErrorSummaryVisible = True
            End If

            Return _Errors
        End Get
    End Property


    Public Sub New()
        Me.HelpLink = Help.Asset_Maintenance
        ' The create form lives for the life of the page, so its handler is attached once here and
        ' every save through it ends in OnAssetAdded.
        Me.CreateAssetDetails = New AssetDetails(Me)
        AddHandler Me.CreateAssetDetails.OnAssetUpdated, New AssetDetails.OnAssetUpdatedEventHandler(AddressOf Me.OnAssetAdded)

        ' The location ID and context passed to the model both follow the user's current context.
        ' For any other context value, m_Assets is left unset.
        Select Case Model.AppUser.LocationContext
            Case Model.LocationContext.Clinic
                Me.m_Assets = New ObservableCollection(Of AssetVM)((From _ModelAsset In Model.AppointmentModule.GetAllAssetsByLocationID(Model.AppUser.SelectedClinicLocation.ID, Model.LocationContext.Clinic) _
                                                                        Select New AssetVM(_ModelAsset)))
            Case Model.LocationContext.LocalAgency
                Me.m_Assets = New ObservableCollection(Of AssetVM)((From _ModelAsset In Model.AppointmentModule.GetAllAssetsByLocationID(Model.AppUser.SelectedLocalAgency.ID, Model.LocationContext.LocalAgency) _
                                                                        Select New AssetVM(_ModelAsset)))
            Case Model.LocationContext.StateAgency
                Me.m_Assets = New ObservableCollection(Of AssetVM)((From _ModelAsset In Model.AppointmentModule.GetAllAssetsByLocationID(Model.AppUser.SelectedStateAgency.ID, Model.LocationContext.StateAgency) _
                                                                        Select New AssetVM(_ModelAsset)))
        End Select

        ' Error listening, element setup and field security run only after the asset list exists.
        Me.ListenforErrorChanges = True
        InitializeElements()
        RunFieldSecurity()

    End Sub

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' A new RelayCommand is returned on each read of the property.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal Param As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Public ReadOnly Property EditAssetCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditAsset)
        End Get
    End Property

    Private Sub OnEditAsset(ByVal obj As Object)

        ' A fresh AssetDetails is built from the current selection on each edit, with its own
        ' handler attached below.
        EditAssetDetails = New AssetDetails(SelectedAsset, Me)
        EditAssetDetails.ShowPopup = True

        'Setup USERCONTROL popupWindow control.
        Dim _MessageBoxVM As New MessageBoxVM()
        ' The page and the edit form share the same MessageBoxVM instance, so dialogs raised by
        ' the form appear through the page.
        Me.MessageBoxVM = _MessageBoxVM
        'Setup Dialog VM and attach to USERCONTROL
        EditAssetDetails.MessageBoxVM = _MessageBoxVM

        EditAssetDetails.PageIsReadOnly = SecurityManager.IsReadOnly(30011, False)

        AddHandler EditAssetDetails.OnAssetUpdated, New AssetDetails.OnAssetUpdatedEventHandler(AddressOf Me.OnAssetDetailsUpdated)
    End Sub

    Private Sub OnAssetDetailsUpdated(ByVal Asset As Model.Asset)
        ' Single throws unless exactly one loaded asset has the saved ID.
        Dim _Selected = Me.Assets.Where(Function(_Item) _Item.ID = Asset.ID).Select(Function(_Item) _Item).Single()

        ' The values are copied into the existing AssetVM rather than replacing it, so the
        ' selection and the item's place in the list are kept.
        _Selected.Name = Asset.Name
        _Selected.Description = Asset.Description
        _Selected.StartDate = Asset.StartDate
        _Selected.EndDate = Asset.EndDate
        _Selected.IsLocation = Asset.IsLocation
        ' Raising "ShowAssets" rebuilds the filtered list, because new dates can change an asset's
        ' Status.
        RaisePropertyChanged("Assets", "ShowAssets")

        PostStatusMessage(String.Format(StringTable.Appointment.AssetMaintenance.InformationMessages.SaveSuccess, _Selected.Name), StatusMessageTypeEnum.Informational)
    End Sub

    Private Sub OnAssetAdded(Asset As Model.Asset)
        ' The new AssetVM wraps the saved model object directly.
        Me.Assets.Add(New AssetVM(Asset))
        RaisePropertyChanged("Assets", "ShowAssets")
        PostStatusMessage(String.Format(StringTable.Appointment.AssetMaintenance.InformationMessages.SaveSuccess, Asset.Name), StatusMessageTypeEnum.Informational)
    End Sub

    ''' <summary>
    ''' Returns True when another asset already has the same name, ignoring case. The asset with
    ''' AssetID is skipped so an edit can keep its own name. For example, "Room A" checked against
    ''' an existing "room a" with ID 5 returns False when AssetID is 5 and True when it is 0. Name
    ''' must not be Nothing, because ToLower is called on it.
    ''' </summary>
    Public Function CheckIfAssetNameIsAlreadyUsed(ByVal Name As String, ByVal AssetID As Integer) As Boolean
        Return m_Assets.Any(Function(_T) _T.Asset.ID <> AssetID _
                               AndAlso String.Equals(Name.ToLower(),
                               _T.Name.ToLower()))
    End Function

End Class

''' <summary>
''' A bindable wrapper over one Model.Asset, where each property reads and writes the wrapped
''' object.
''' </summary>
Public Class AssetVM
    Inherits ViewModelBase

    ''' <summary>
    ''' The default instance is replaced by the one given to the constructor.
    ''' </summary>
    Private m_Asset As New Model.Asset

    Public Property Asset As Model.Asset
        Get
            Return m_Asset
        End Get
        Set(value As Model.Asset)
            ' Replacing the wrapped asset raises no change notice, so bindings keep showing the
            ' old values.
            m_Asset = value
        End Set
    End Property

    Public Property ID As Integer
        Get
            Return m_Asset.ID
        End Get
        Set(value As Integer)
            m_Asset.ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property

    Public Property Name As String
        Get
            Return m_Asset.Name
        End Get
        Set(value As String)
            m_Asset.Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property


    Public Property StateAgencyID As Integer?
        Get
            Return m_Asset.StateAgencyID
        End Get
        Set(value As Integer?)
            m_Asset.StateAgencyID = value
            RaisePropertyChanged("StateAgencyID")
        End Set
    End Property


    Public Property LocalAgencyID As Integer?
        Get
            Return m_Asset.LocalAgencyID
        End Get
        Set(value As Integer?)
            m_Asset.LocalAgencyID = value
            RaisePropertyChanged("LocalAgencyID")
        End Set
    End Property


    Public Property ClinicID As Integer?
        Get
            Return m_Asset.ClinicID
        End Get
        Set(value As Integer?)
            m_Asset.ClinicID = value
            RaisePropertyChanged("ClinicID")
        End Set
    End Property

    Public Property Description As String
        Get
            Return m_Asset.Description
        End Get
        Set(value As String)
            m_Asset.Description = value
            RaisePropertyChanged("Description")
        End Set
    End Property

    Public Property StartDate As Date
        Get
            Return m_Asset.StartDate
        End Get
        Set(value As Date)
            m_Asset.StartDate = value
            RaisePropertyChanged("StartDate")
        End Set
    End Property

    Public Property EndDate As Date?
        Get
            Return m_Asset.EndDate
        End Get
        Set(value As Date?)
            m_Asset.EndDate = value
            RaisePropertyChanged("EndDate")
        End Set
    End Property


    Public ReadOnly Property CreatedDate As Date
        Get
            Return m_Asset.CreatedDate
        End Get
    End Property

    Public ReadOnly Property StartDateString As String
        Get
            ' Date.MinValue is treated as "no start date" and shown as empty. IIf evaluates both
            ' branches before choosing one, and its Object result is turned back into a String.
            Return IIf(StartDate > Date.MinValue, StartDate.ToString("MM/dd/yyyy"), String.Empty).ToString
        End Get
    End Property

    Public ReadOnly Property EndDateString As String
        Get
            ' A missing end date is shown as an empty string.
            If EndDate.HasValue Then
                Return EndDate.Value.ToString("MM/dd/yyyy")
            End If
            Return String.Empty
        End Get
    End Property


    Public Property IsLocation As Boolean
        Get
            Return m_Asset.IsLocation
        End Get
        Set(value As Boolean)
            m_Asset.IsLocation = value
            ' IsLocationString is derived from IsLocation, so it is notified in the same call.
            RaisePropertyChanged("IsLocation", "IsLocationString")
        End Set
    End Property
    Public ReadOnly Property IsLocationString() As String
        Get
            Return If(IsLocation, StringTable.Appointment.AssetMaintenance.Location.IsLocation, StringTable.Appointment.AssetMaintenance.Location.NotLocation)
        End Get
    End Property

    Public ReadOnly Property Status As String
        Get
            ' An asset is enabled when it has started and has either no end date or an end date on
            ' or after today. Both bounds are inclusive, so an asset that started yesterday and
            ' ends today is enabled. One that ended yesterday is disabled.
            If Asset.StartDate <= Model.TormevoDate.Today.Date AndAlso (Asset.EndDate Is Nothing OrElse Asset.EndDate >= Model.TormevoDate.Today.Date) Then
                Return StringTable.Appointment.AssetMaintenance.Status.EnabledStatus
            End If
            Return StringTable.Appointment.AssetMaintenance.Status.DisabledStatus
        End Get

    End Property

    ''' <summary>
    '''  Constructor.
    ''' </summary>
    ''' <param name="_Asset"></param>
    ''' <remarks></remarks>
    Public Sub New(_Asset As Model.Asset)
        ' The given model object is kept as-is, so edits made through this wrapper change that
        ' same object.
        Me.m_Asset = _Asset
    End Sub

    Public Overrides Function ToString() As String
        ' Controls that show the object as text display the asset name.
        Return Me.Name
    End Function
End Class
