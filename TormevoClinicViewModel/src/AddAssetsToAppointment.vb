' Offers a popup where the user picks assets for an appointment from a list of calendar resources.
' Each resource is wrapped in a MultiSelectAsset, and its SelectionChanged event calls back into
' the parent's Validate. Assets already on the appointment start out selected. On save, the ticked
' resources become AppointmentAsset records that replace the appointment's asset list and are
' raised together with their display names; cancel only raises an event.
Imports System.Collections.ObjectModel
Imports Tormevo.Utilities.Interfaces
Imports Tormevo.Utilities.Services

Public Class AddAssetsToAppointment
    Inherits ViewModelBase

    ''' <summary>
    ''' Raised after the appointment's Assets list has been replaced; both lists follow the same
    ''' order, one name per asset.
    ''' </summary>
    Public Event AddAssetsToAppointmentSaveClicked(SelectedAssetList As List(Of Model.AppointmentAsset), SelectedAssetsName As List(Of DisplayStringValue))
    Public Event AddAssetsToAppointmentCancelled()

    Private m_ShowPopup As Boolean
    Private m_Assets As ObservableCollection(Of MultiSelectAsset)
    Private m_Appointment As Model.Appointment
    Private m_IsAtleastOneAssetAvailable As Boolean
    Sub New(Assets As List(Of CalendarResource), Appointment As Tormevo.Model.Appointment)
        m_Appointment = Appointment
        ' Assets must not be Nothing because Select is called on it directly; an empty list falls
        ' through to the unavailable branch below.
        m_Assets = New ObservableCollection(Of MultiSelectAsset)(Assets.Select(Function(_A As CalendarResource) New MultiSelectAsset(_A)).ToList)
        If (m_Assets IsNot Nothing AndAlso m_Assets.Count > 0) Then
            For Each AssetItem As MultiSelectAsset In m_Assets
                ' Handlers are attached before preselection, so setting IsSelected below also runs
                ' Validate once for each existing asset.
                AddHandler AssetItem.SelectionChanged, AddressOf OnAssetSelectionChanged
            Next
            If (Appointment.Assets IsNot Nothing AndAlso Appointment.Assets.Count > 0) Then
                Appointment.Assets.ForEach(Sub(_A As Model.AppointmentAsset)
                                               ' Single throws if an existing AssetID matches no
                                               ' resource or more than one, so each asset on the
                                               ' appointment must appear exactly once among the
                                               ' resources.
                                               Dim VarAssetSingle As MultiSelectAsset = m_Assets.Single(Function(_At) _At.Asset.ID = _A.AssetID)
                                               VarAssetSingle.IsSelected = True
                                           End Sub)
            End If

            m_IsAtleastOneAssetAvailable = True
        Else
            m_IsAtleastOneAssetAvailable = False
        End If
    End Sub

    Property Assets As ObservableCollection(Of MultiSelectAsset)
        Get
            Return m_Assets
        End Get
        Set(value As ObservableCollection(Of MultiSelectAsset))
            m_Assets = value
            RaisePropertyChanged("Assets")
        End Set
    End Property

    ReadOnly Property Appointment As Tormevo.Model.Appointment
        Get
            Return m_Appointment
        End Get
    End Property

    ReadOnly Property IsAtleastOneAssetAvailable As Boolean
        Get
            Return m_IsAtleastOneAssetAvailable
        End Get
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property AddAssetCommand() As System.Windows.Input.ICommand
        Get
            ' Each read builds a new RelayCommand; nothing is cached between reads.
            Return New RelayCommand(New Action(Of Object)(AddressOf Me.OnSave))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf Me.OnCancel))
        End Get
    End Property


    Private Sub OnSave(NavigateTo As Object)
        If (Validate()) Then
            ' Order follows the Assets collection: with resources A, B, C and only B and C ticked,
            ' both output lists hold B then C.
            Dim SelectedAssets As List(Of CalendarResource) = Assets.Where(Function(_A As MultiSelectAsset) _A.IsSelected).Select(Function(_A As MultiSelectAsset) _A.Asset).ToList()
            Dim SelectedAssetsList As New List(Of Model.AppointmentAsset)
            Dim SelectedAssetsName As New List(Of DisplayStringValue)

            For Each _A As CalendarResource In SelectedAssets
                Dim AppointmentAsset As New Model.AppointmentAsset
                AppointmentAsset.Appointment = m_Appointment
                AppointmentAsset.AssetID = _A.ID
                SelectedAssetsName.Add(New DisplayStringValue With {.Name = _A.Name})
                SelectedAssetsList.Add(AppointmentAsset)
            Next
            ' Replaces rather than merges, so previously attached assets that are now unticked are
            ' dropped.
            m_Appointment.Assets = SelectedAssetsList

            RaiseEvent AddAssetsToAppointmentSaveClicked(SelectedAssetsList, SelectedAssetsName)
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnCancel(NavigateTo As Object)
        RaiseEvent AddAssetsToAppointmentCancelled()
    End Sub

    Private Sub OnAssetSelectionChanged(IsSelected As Boolean)
        Validate()
    End Sub

    ''' <summary>
    ''' Clears errors, re-notifies Assets and hides the summary, then returns True in every case, so
    ''' OnSave always takes its save branch.
    ''' </summary>
    Private Function Validate() As Boolean
        ClearAllValidationErrors()
        RaisePropertyChanged("Assets")
        IsValidationErrorSummaryVisible = False
        Return True
    End Function

End Class

Public Class MultiSelectAsset
    Inherits ViewModelBase

    Private m_IsSelected As Boolean = False

    Public Event SelectionChanged(IsAdded As Boolean)

    Public Sub New(CalendarAsset As CalendarResource)
        Me.Asset = CalendarAsset
    End Sub

    Public Property Asset As CalendarResource

    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            m_IsSelected = value
            ' Fires on every set, even when the value is unchanged, and before the property
            ' notification.
            RaiseEvent SelectionChanged(value)
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

    ''' <summary>
    ''' Raises only PropertyChanged, so bindings refresh but the parent's Validate is not triggered.
    ''' </summary>
    Public Sub InternalSelectionOrUnSelection(Selection As Boolean)
        m_IsSelected = Selection
        RaisePropertyChanged("IsSelected")
    End Sub

End Class
