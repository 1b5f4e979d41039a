' Manages the asset list for the user's current location and hosts an AssetDetails form as a
' child. The location context decides which owner ID is used to load the list and to pick the
' selected row. When the child raises OnAssetUpdated, the list is reloaded and a row is selected
' again. Deleting asks for confirmation, runs the model's conflict check, deletes the asset and
' reloads the list.
Imports Tormevo.Model
Imports Tormevo.Framework
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Transactions

#Region " AssetMaintenance "

Partial Public Class AssetMaintenance
    Inherits ViewModelBase

#Region "Class Variables"
    ''' <summary>
    ''' Rows built from the model. RefreshAssetList also copies them into the observable Assets
    ''' collection.
    ''' </summary>
    Private m_AssetList As List(Of AssetVM)
    Private m_EndDateConflicts As List(Of AssetEndDateConflictDetails)
    ''' <summary>
    ''' Declared WithEvents so the OnAssetUpdated handler follows whichever AssetDetails is
    ''' assigned.
    ''' </summary>
    Private WithEvents m_AssetDetailsVM As AssetDetails
#End Region
#Region "Properties"

    Public Property AssetDetailsVM() As AssetDetails
        Get
            Return m_AssetDetailsVM
        End Get
        Set(ByVal Val As AssetDetails)
            m_AssetDetailsVM = Val
            ' Raised with no name, so every binding refreshes, not just this property.
            RaisePropertyChanged()
        End Set
    End Property

    Public Property AssetList() As List(Of AssetVM)
        Get
            Return m_AssetList
        End Get
        Set(ByVal value As List(Of AssetVM))
            m_AssetList = value
            RaisePropertyChanged("AssetList")
        End Set
    End Property

    Public ReadOnly Property EndDateConflicts() As List(Of AssetEndDateConflictDetails)
        Get
            Return m_EndDateConflicts
        End Get

    End Property

    Public ReadOnly Property ShowEndDateConflicts() As Boolean
        Get
            ' Treats a missing list as having no conflicts.
            If Nothing Is m_EndDateConflicts Then
                Return False
            End If
            Return (m_EndDateConflicts.Count > 0)
        End Get
    End Property

#End Region

#Region "Delete Asset"
    Public ReadOnly Property BPDeleteAssetCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteAsset, Function() SecurityManager.HasUpdateAccess(30011, True))
        End Get
    End Property

    Public Sub OnDeleteAsset(ByVal obj As Object)

        ' With nothing selected, no prompt is shown.
        If (m_SelectedAsset Is Nothing) Then
            Return
        End If

        ' The "*asset*" placeholder in the message text is replaced with the selected asset's
        ' name.
        Dim assetMessage = StringTable.DeleteAssetMessage.Replace("*asset*", m_SelectedAsset.Name)
        ShowHeaderedMessageBox(StringTable.DeleteAssetConfirmation, assetMessage, MessageBoxButton.YesNo, MessageBoxImage.Warning, AddressOf OnDeleteAssetConfirmationwithheader)

    End Sub

#End Region

    Public Sub SelectAssetAfterFilter()
        m_SelectedAsset = getSelectedItem()
        RaisePropertyChanged("SelectedAsset")
    End Sub
    ''' <summary>
    ''' Returns the first row owned by the context's selected location, not the row that was
    ''' selected before. It returns Nothing when no row matches. Any context other than clinic or
    ''' business unit uses the state branch.
    ''' </summary>
    Public Function getSelectedItem() As AssetVM
        Dim filteredSelectedAsset As AssetVM
        If (AppUser.LocationContext = LocationContext.ClinicLocation) Then
            filteredSelectedAsset = AssetList.Where(Function(c) c.ClinicID = AppUser.SelectedClinicLocation.ID).FirstOrDefault
        ElseIf (AppUser.LocationContext = LocationContext.BusinessUnit) Then
            filteredSelectedAsset = AssetList.Where(Function(c) c.LocalAgencyID = AppUser.SelectedLocalAgency.ID).FirstOrDefault
        Else
            filteredSelectedAsset = AssetList.Where(Function(c) c.StateAgencyID = AppUser.SelectedStateAgency.ID).FirstOrDefault
        End If
        Return filteredSelectedAsset
    End Function


#Region "Update Event"

    ''' <summary>
    ''' Runs after the child saves: reloads the list and moves the selection to the first matching
    ''' row.
    ''' </summary>
    Private Sub OnAssetUpdated(ByVal Asset As Asset) Handles m_AssetDetailsVM.OnAssetUpdated
        RefreshAssetList()
        m_SelectedAsset = getSelectedItem()
        RaisePropertyChanged("SelectedAsset")
    End Sub

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Shadows the base InitializeElements. It creates an add-mode child that uses this object as
    ''' its owner.
    ''' </summary>
    Public Shadows Sub InitializeElements()
        AssetDetailsVM = New AssetDetails(Me)
        m_EndDateConflicts = New List(Of AssetEndDateConflictDetails)
        RefreshAssetList()
        m_SelectedAsset = getSelectedItem()
    End Sub

#End Region

    ''' <summary>
    ''' Loads through a throwaway Asset that carries only the owner ID for the context.
    ''' </summary>
    Private Sub RefreshAssetList()
        Dim asset As Asset = New Asset
        If (AppUser.LocationContext = LocationContext.BusinessUnit) Then
            asset.LocalAgencyID = AppUser.SelectedLocalAgency.ID
        ElseIf (AppUser.LocationContext = LocationContext.StateLocation) Then
            asset.StateAgencyID = AppUser.SelectedStateAgency.ID
        Else
            asset.ClinicID = AppUser.SelectedClinicLocation.ID
        End If
        AssetList = asset.GetAssetList
        ' The previous selection is looked up by ID in the new rows so it points at a fresh
        ' object. It becomes Nothing if the asset is gone.
        If (Not m_SelectedAsset Is Nothing) Then
            m_SelectedAsset = AssetList.Where(Function(a) a.ID = m_SelectedAsset.ID).FirstOrDefault()
        End If
        Assets = New ObservableCollection(Of AssetVM)(AssetList)
        RaisePropertyChanged("ShowAssets")
        RaisePropertyChanged("AssetList")
    End Sub

    Private Sub OnDeleteAssetConfirmationwithheader(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' Builds a minimal model from the selected row, stores the conflict check result, deletes
        ' the asset and reloads the list.
        If (Param.Result = MessageBoxResult.Yes) Then
            Dim assetToDelete As Asset = New Asset
            assetToDelete.ID = m_SelectedAsset.ID
            assetToDelete.StartDate = m_SelectedAsset.StartDate
            assetToDelete.EndDate = m_SelectedAsset.EndDate

            m_EndDateConflicts = assetToDelete.CheckCanDeleteAsset(GetLoggedInUserLocationID, AppUser.LocationContext, m_SelectedAsset.ID)
            assetToDelete.DeleteAsset()
            RefreshAssetList()
        End If

        ' Raised whatever the answer, so the conflict display always refreshes.
        RaisePropertyChanged("EndDateConflicts")
        RaisePropertyChanged("ShowEndDateConflicts")

    End Sub

    Private Sub OnDeleteAssetConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)

        If (Param.Result = MessageBoxResult.Yes) Then
            Dim assetToDelete As Asset = New Asset
            assetToDelete.ID = m_SelectedAsset.ID
            assetToDelete.StartDate = m_SelectedAsset.StartDate
            assetToDelete.EndDate = m_SelectedAsset.EndDate

            m_EndDateConflicts = assetToDelete.CheckCanDeleteAsset(GetLoggedInUserLocationID, AppUser.LocationContext, m_SelectedAsset.ID)
            assetToDelete.DeleteAsset()
            ' Drops the child form and the selection before the reload, so RefreshAssetList finds
            ' no deleted ID to look up.
            AssetDetailsVM = Nothing
            'Update Details View
            m_SelectedAsset = Nothing
            RefreshAssetList()
        End If

        RaisePropertyChanged("EndDateConflicts")
        RaisePropertyChanged("ShowEndDateConflicts")

    End Sub

    ''' <summary>
    ''' Returns the selected location's ID for the current context; any other context gives 0.
    ''' </summary>
    Private Function GetLoggedInUserLocationID() As Integer
        Dim appLocationID As Integer
        If (AppUser.LocationContext = LocationContext.ClinicLocation) Then
            appLocationID = AppUser.SelectedClinicLocation.ID
        ElseIf (AppUser.LocationContext = LocationContext.BusinessUnit) Then
            appLocationID = AppUser.SelectedLocalAgency.ID
        ElseIf (AppUser.LocationContext = LocationContext.StateLocation) Then
            appLocationID = AppUser.SelectedStateAgency.ID
        End If
        Return appLocationID
    End Function

#Region "Save Button"

    Private Sub RunFieldSecurity()

    End Sub

#End Region

End Class

Module AssetListExtensions

    ''' <summary>The assets of the location the asset names, as rows of the asset list.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetAssetList(Asset As Asset) As List(Of AssetVM)
        ' ConvertAll keeps the model order and wraps each asset in one AssetVM.
        Return Asset.GetAssets().ConvertAll(Function(_Asset) New AssetVM(_Asset))
    End Function

End Module

#End Region
