' Manages the add-or-edit form for a single asset shown in a popup, working on one Asset model
' object. In add mode InitializeElements fills a new model for the user's current location
' context. In edit mode the second constructor copies a list row into the model. The property
' setters trim text, mark the page dirty and call Validate. Validate checks that the name is
' present and unique, using the owning AssetMaintenance, checks the date order, and asks the model
' for scheduling conflicts. The Add and Save commands first run CheckPreSaveValidation, then save
' and raise OnAssetUpdated so the owner reloads its list.
Imports Tormevo.Model
Imports Tormevo.Framework
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Transactions

#Region " AssetDetails "
Public Class AssetDetails
    Inherits ViewModelBase

#Region "Declarations & Properties"

    ''' <summary>
    ''' Raised with the saved model after a successful add or save; AssetMaintenance handles it to
    ''' reload and reselect.
    ''' </summary>
    Public Event OnAssetUpdated(ByVal Asset As Asset)

    Private m_ShowPopup As Boolean
    Private m_IsEditMode As Boolean
    ''' <summary>
    ''' The model being edited. InitializeElements replaces it with a new instance, so anything
    ''' holding the old reference keeps the old object.
    ''' </summary>
    Private m_Asset As Asset = New Asset
    ''' <summary>
    ''' The start date as the form shows it, kept apart from the model. The model's StartDate is
    ''' only overwritten when this has a value, so clearing the field leaves the model's last start
    ''' date in place.
    ''' </summary>
    Private m_AssetStartDate As Nullable(Of Date) = TormevoDate.Today
    ''' <summary>
    ''' Filled by Validate from the model's conflict lookups; the Show* properties and the error
    ''' messages depend on them.
    ''' </summary>
    Private m_StartDateConflicts As List(Of AssetEndDateConflictDetails) = New List(Of AssetEndDateConflictDetails)
    Private m_EndDateConflicts As List(Of AssetEndDateConflictDetails) = New List(Of AssetEndDateConflictDetails)
    ''' <summary>
    ''' The owner, needed by Validate for the duplicate-name check.
    ''' </summary>
    Private m_AssetMaintenanceVM As AssetMaintenance

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Add mode: the form starts blank for the current location and is not in edit mode.
    ''' </summary>
    Public Sub New(ByVal AssetMaintenanceVM As AssetMaintenance)
        Me.m_AssetMaintenanceVM = AssetMaintenanceVM
        InitializeElements()
    End Sub

    ''' <summary>
    ''' Edit mode: the fields are written straight to the model rather than through the setters, so
    ''' no validation runs and nothing is marked dirty while copying.
    ''' </summary>
    Public Sub New(ByVal Asset As AssetVM, ByVal AssetMaintenanceVM As AssetMaintenance)
        Me.m_AssetMaintenanceVM = AssetMaintenanceVM
        Me.m_Asset.ClinicID = Asset.ClinicID
        Me.m_Asset.LocalAgencyID = Asset.LocalAgencyID
        Me.m_Asset.StateAgencyID = Asset.StateAgencyID
        Me.m_Asset.ID = Asset.ID
        Me.m_Asset.Name = Asset.Name
        Me.m_Asset.Description = Asset.Description
        Me.m_Asset.StartDate = Asset.StartDate
        Me.m_Asset.EndDate = Asset.EndDate
        Me.m_Asset.IsLocation = Asset.IsLocation
        Me.m_AssetStartDate = Asset.StartDate
        Me.m_Asset.CreatedDate = Asset.CreatedDate
        Me.m_IsEditMode = True
        Me.PageIsDirty = False
    End Sub

#End Region

#Region "Fields"

    Public Property ShowPopup() As Boolean
        Get
            Return Me.m_ShowPopup
        End Get

        Set(ByVal Val As Boolean)
            Me.m_ShowPopup = Val
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property Header() As String
        Get
            If (IsEditMode) Then
                Return "Asset Details"
            Else
                Return "Add Asset"
            End If

        End Get
    End Property

    Public ReadOnly Property IsEditMode() As Boolean
        Get
            Return Me.m_IsEditMode
        End Get
    End Property

    ''' <summary>
    ''' In add mode the location flag is editable. In edit mode it is editable only on the creation
    ''' day, since only the date parts are compared. For example, an asset created yesterday returns
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsLocationEnabled() As Boolean
        Get
            If (IsEditMode = True) Then
                If ((Me.m_Asset.CreatedDate.Date = TormevoDate.Today.Date) = True) Then
                    Return (True)
                Else
                    Return (False)
                End If
            Else
                Return (True)
            End If
        End Get
    End Property

    Public Property ID() As Integer
        Get
            Return Me.m_Asset.ID
        End Get
        Set(ByVal value As Integer)
            Me.m_Asset.ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me.m_Asset.Name
        End Get
        Set(ByVal Val As String)
            ' Trims the value, and a blank or whitespace-only name becomes Nothing so Validate
            ' reports RequireName. For example, "  " is stored as Nothing.
            If (Not Val Is Nothing) Then
                Val = Val.Trim()
            End If
            If String.IsNullOrWhiteSpace(Val) Then Val = Nothing
            Me.m_Asset.Name = Val
            Validate("Name")
            PageIsDirty = True
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Description() As String
        Get
            Return Me.m_Asset.Description
        End Get
        Set(ByVal Val As String)
            If (Not Val Is Nothing) Then
                Val = Val.Trim()
            End If
            ' Same normalisation as Name, but Description is never validated.
            If String.IsNullOrWhiteSpace(Val) Then Val = Nothing
            Me.m_Asset.Description = Val
            PageIsDirty = True
            RaisePropertyChanged("Description")
        End Set
    End Property

    Public Property StartDate() As Nullable(Of Date)
        Get
            Return Me.m_AssetStartDate
        End Get
        Set(ByVal Val As Nullable(Of Date))
            ' With nullable operands, <> gives Nothing when either side is empty, and If treats
            ' that as False. The HasValue checks make the body run whenever either side is empty.
            ' Equal non-empty dates skip it entirely, which also skips validation. No direct
            ' PropertyChanged is raised here, because Validate raises it at its end.
            If (Val <> Me.m_AssetStartDate OrElse
                Not Val.HasValue OrElse
                Not Me.m_AssetStartDate.HasValue) Then
                Me.m_AssetStartDate = Val
                If (Me.m_AssetStartDate.HasValue) Then
                    Me.m_Asset.StartDate = Me.m_AssetStartDate.Value
                End If
                PageIsDirty = True
                Validate("StartDate")
            End If
        End Set
    End Property

    Public Property EndDate() As Nullable(Of Date)
        Get
            Return Me.m_Asset.EndDate
        End Get
        Set(ByVal Val As Nullable(Of Date))
            ' Same change test as StartDate. Unlike the start date, the end date may be set to
            ' Nothing, which stores Nothing in the model.
            If (Val <> Me.m_Asset.EndDate OrElse
                Not Val.HasValue OrElse
                Not Me.m_Asset.EndDate.HasValue) Then
                Me.m_Asset.EndDate = Val
                Validate("EndDate")
                PageIsDirty = True
            End If
        End Set
    End Property

    Public Property IsLocation() As Boolean
        Get
            Return Me.m_Asset.IsLocation
        End Get
        Set(ByVal Val As Boolean)
            Me.m_Asset.IsLocation = Val
            PageIsDirty = True
            RaisePropertyChanged("IsLocation")
        End Set
    End Property

    Public ReadOnly Property StartDateConflicts() As List(Of AssetEndDateConflictDetails)
        Get
            Return Me.m_StartDateConflicts
        End Get

    End Property

    ''' <summary>
    ''' Treats a missing list as having no conflicts.
    ''' </summary>
    Public ReadOnly Property ShowStartDateConflicts() As Boolean
        Get
            If Nothing Is Me.m_StartDateConflicts Then
                Return False
            End If
            Return (Me.m_StartDateConflicts.Count > 0)
        End Get
    End Property

    Public ReadOnly Property EndDateConflicts() As List(Of AssetEndDateConflictDetails)
        Get
            Return Me.m_EndDateConflicts
        End Get

    End Property

    Public ReadOnly Property ShowEndDateConflicts() As Boolean
        Get
            If Nothing Is Me.m_EndDateConflicts Then
                Return False
            End If
            Return (Me.m_EndDateConflicts.Count > 0)
        End Get
    End Property

#End Region

#Region "Validation"

    ''' <summary>
    ''' Clears the property's own errors first so each call rebuilds them from scratch. The last
    ''' step raises PropertyChanged for the property, and that is how the date setters notify the
    ''' UI.
    ''' </summary>
    Private Overloads Sub Validate(ByVal propertyName As String)

        ClearValidationErrors(propertyName)

        Select Case propertyName

            Case "Name"

                If String.IsNullOrWhiteSpace(Me.m_Asset.Name) Then
                    AddValidationError(propertyName, StringTable.Appointment.AssetMaintenance.ValidationErrorMessages.RequireName, MessageType.Erratum)
                Else
                    ' Passes the asset's ID along with the name to the owner's duplicate check.
                    If Me.m_AssetMaintenanceVM.CheckIfAssetNameIsAlreadyUsed(Me.m_Asset.Name, Me.m_Asset.ID) Then
                        AddValidationError(propertyName, StringTable.Appointment.AssetMaintenance.ValidationErrorMessages.DuplicateName, MessageType.Erratum)
                    End If
                End If
            Case "StartDate"
                ' An empty date or Date.MinValue is treated as no start date and falls to
                ' StartRequired.
                If StartDate.HasValue AndAlso StartDate.Value > Date.MinValue Then
                    ' A start date before today stops here, so neither the end comparison nor the
                    ' conflict lookup runs.
                    If StartDate.Value < TormevoDate.Today Then
                        AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.StartTodayComparison, MessageType.Erratum)
                    Else
                        If EndDate.HasValue AndAlso EndDate.Value > Date.MinValue Then
                            If StartDate.Value > EndDate.Value Then
                                AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.StartEndComparison, MessageType.Erratum)
                            Else
                                ' The start date now fits before the end date, so a leftover
                                ' EndDate error is removed, unless it came from end-date
                                ' conflicts, which must stay. The raise refreshes the EndDate
                                ' binding.
                                If (HasError("EndDate") AndAlso ShowEndDateConflicts = False) Then
                                    ClearValidationErrors("EndDate")
                                    RaisePropertyChanged("EndDate")
                                End If
                            End If
                        End If
                        ' This conflict lookup runs for any start date from today on, with or
                        ' without an end date.
                        m_StartDateConflicts = Me.m_Asset.CheckCanChangeAssetStartDateByLocation(GetLoggedInUserLocationID, AppUser.LocationContext, Me.m_Asset.ID, StartDate.Value)
                        ' Any returned conflict blocks the new start date; the list itself is
                        ' exposed through StartDateConflicts.
                        If m_StartDateConflicts IsNot Nothing AndAlso m_StartDateConflicts.Count > 0 Then
                            AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.StartDateCannotChange, MessageType.Erratum)
                        End If
                    End If
                Else
                    AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.StartRequired, MessageType.Erratum)
                End If
                ' Raised in every StartDate branch so the conflict list and its visibility refresh
                ' together.
                RaisePropertyChanged("StartDateConflicts", "ShowStartDateConflicts")
            Case "EndDate"
                ' The end date is optional: with no value there is no error, and the end conflict
                ' list is not recomputed.
                If EndDate.HasValue Then
                    If StartDate.HasValue AndAlso StartDate.Value > Date.MinValue Then
                        ' An end date equal to the start date is allowed; only a strictly earlier
                        ' one is an error.
                        If EndDate.Value < StartDate.Value Then
                            AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.EndStartComparison, MessageType.Erratum)
                        Else
                            ' A start-date error is cleared only when the start is today or later
                            ' and it did not come from conflicts. A start before today keeps its
                            ' error.
                            If (StartDate.Value >= TormevoDate.Today AndAlso HasError("StartDate") AndAlso
                                ShowStartDateConflicts = False) Then
                                ClearValidationErrors("StartDate")
                                RaisePropertyChanged("StartDate")
                            End If
                        End If
                    End If
                    ' The end-date conflict lookup runs for any end value, even when the end date
                    ' is before the start date.
                    m_EndDateConflicts = Me.m_Asset.CheckCanChangeAssetEndDateByLocation(GetLoggedInUserLocationID, AppUser.LocationContext, Me.m_Asset.ID, EndDate.Value)
                    If m_EndDateConflicts IsNot Nothing AndAlso m_EndDateConflicts.Count > 0 Then
                        AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.EndDateCannotChange, MessageType.Erratum)
                    End If

                End If
                RaisePropertyChanged("EndDateConflicts", "ShowEndDateConflicts")

        End Select
        RaisePropertyChanged(propertyName)
    End Sub

    ''' <summary>
    ''' A field that was never validated, such as one left untouched on a new asset, has its current
    ''' value reassigned through its setter. Name's setter always validates, while the date setters
    ''' do so only under their change-or-empty test.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("Name") Then Name = Me.m_Asset.Name
        If Not HasBeenValidated("StartDate") Then StartDate = Me.m_AssetStartDate
        If Not HasBeenValidated("EndDate") Then EndDate = Me.m_Asset.EndDate
        ' The error summary appears only when some property still holds an error.
        IsValidationErrorSummaryVisible = Not IsValid
    End Sub

#End Region

#Region "Add button Command"

    Public ReadOnly Property AddAssetCommand() As ICommand
        Get
            ' A new command is built on each get; its enabled state comes from the update-access
            ' check for 30011.
            Return New RelayCommand(AddressOf OnAddAsset, Function() SecurityManager.HasUpdateAccess(30011, True))
        End Get
    End Property

    ''' <summary>
    ''' Adds the asset: validates, saves, stores the returned ID and creation time, and raises the
    ''' event with this model. Only then does it clear the form, because OnClear replaces m_Asset.
    ''' </summary>
    Private Sub OnAddAsset(ByVal obj As Object)
        CheckPreSaveValidation()
        If (IsValid) Then
            'No Error Save
            Dim assetID As Integer
            assetID = Me.m_Asset.SaveAssetDetails()
            Me.m_Asset.ID = assetID
            Me.m_Asset.CreatedDate = Now
            RaiseEvent OnAssetUpdated(Me.m_Asset)
            ' The form resets to an empty add form so another asset can be entered.
            OnClear(Nothing)
        End If
    End Sub
#End Region

#Region "Clear button Command"

    Public ReadOnly Property ClearCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property

    Public Sub OnClear(ByVal obj As Object)
        InitializeElements()
        ' Raised with no name so every binding refreshes after the reset.
        RaisePropertyChanged()
    End Sub

#End Region

#Region "Save button Command"

    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function() SecurityManager.HasUpdateAccess(30011, True))
        End Get
    End Property

    ''' <summary>
    ''' An unchanged form just closes. An invalid form stays open with its errors shown, and
    ''' PageIsDirty stays True.
    ''' </summary>
    Private Sub OnSave(ByVal obj As Object)
        If (PageIsDirty) Then

            CheckPreSaveValidation()
            If (IsValid) Then
                'No Error Save
                Me.m_Asset.SaveAssetDetails()
                RaiseEvent OnAssetUpdated(Me.m_Asset)
                ShowPopup = False
                PageIsDirty = False
            End If
        Else
            ShowPopup = False
            PageIsDirty = False
        End If
    End Sub

#End Region

#Region "Cancel Button"

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal obj As Object)
        ' The save prompt is shown only for unsaved edits on a form that is not read-only;
        ' otherwise the popup closes at once.
        If (Me.PageIsDirty AndAlso Not Me.PageIsReadOnly) Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save",
                           MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            ShowPopup = False
            PageIsDirty = False
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' Yes saves through the command and closes only if the form is valid. No discards the
        ' edits and closes. Cancel leaves the popup open.
        If Param.Result = MessageBoxResult.Yes Then
            BPSaveCommand.Execute(Nothing)
            If IsValid Then
                ShowPopup = False
            End If
        ElseIf Param.Result = MessageBoxResult.No Then
            PageIsDirty = False
            ShowPopup = False

        End If
    End Sub

#End Region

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

#Region "Initialization"

    ''' <summary>
    ''' Resets to add mode: a new model owned by the current location, a start date of today and no
    ''' end date. The conflict lists are not reset here.
    ''' </summary>
    Private Sub InitializeElements()
        Me.m_Asset = New Asset
        If (AppUser.LocationContext = LocationContext.ClinicLocation) Then
            Me.m_Asset.ClinicID = AppUser.SelectedClinicLocation.ID
        ElseIf (AppUser.LocationContext = LocationContext.BusinessUnit) Then
            Me.m_Asset.LocalAgencyID = AppUser.SelectedLocalAgency.ID
        ElseIf (AppUser.LocationContext = LocationContext.StateLocation) Then
            Me.m_Asset.StateAgencyID = AppUser.SelectedStateAgency.ID
        End If
        Me.m_Asset.StartDate = TormevoDate.Today
        Me.m_AssetStartDate = TormevoDate.Today
        Me.m_Asset.EndDate = Nothing
        Me.m_IsEditMode = False
        PageIsDirty = False
        ClearAllValidationErrors()
    End Sub

#End Region

End Class

#End Region
