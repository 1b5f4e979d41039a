' Backs a screen for maintaining geographic areas. Areas are built either from counties or from
' zipcodes, and the screen offers only the counties and zipcodes that no existing definition uses
' yet. The constructor loads the active areas and then calls InitializeProperties. That method
' fills the shared county, zipcode and city caches once, reloads all definitions, picks the county
' or zipcode unit and recomputes the available lists through UpdateAvailableLists. Add and edit
' open a GeographicArea popup, and its save handler updates the list and calls
' InitializeProperties again. Remove first checks peer-group usage, then asks for confirmation and
' saves the area as inactive.
Imports Microsoft.Practices.Composite.Events
Imports System.Collections.ObjectModel
Imports Tormevo.Model
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.ClinicSecurity
Imports Tormevo.Model.Lookup

Public Class VendorGeographicAreas
    Inherits ViewModelBase
    Implements INotShowVendorHeader

    ''' <summary>
    ''' Current unit, County or Zipcode. InitializeProperties and the IsCounty and IsZipcode setters
    ''' write it, and OnEditGeographicArea reads it to decide whether to fill the popup's county
    ''' selection or its zipcode selection.
    ''' </summary>
    Private m_GeographicAreaUnitID As Integer
    Private m_GeographicAreaUnit As GeographicAreaUnit
    Private m_GeographicArea As GeographicArea
    Private m_IsCounty As Boolean
    Private m_IsZipcode As Boolean
    Private m_IsCountyEnabled As Boolean
    Private m_IsZipcodeEnabled As Boolean
    ''' <summary>
    ''' Starts empty so it is never Nothing before UpdateAvailableLists replaces it with the unused
    ''' zipcodes.
    ''' </summary>
    Private m_UndefinedCityAndZipcodeList As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
    Private m_IsZipcodeVisible As Boolean
    Private m_IsCountyVisible As Boolean
    Private m_UndefinedZipcodeCount As Integer = 0
    Private m_UndefinedCountyCount As Integer = 0
    Private m_GeographicAreaModel As Tormevo.Model.GeographicArea = New Tormevo.Model.GeographicArea
    Private m_IsSlotVisible As Boolean
    ''' <summary>
    ''' Set to False by InitializeProperties once any active area exists, and back to True when none
    ''' remain.
    ''' </summary>
    Private m_IsEnabledCriteria As Boolean = True
    Private m_MessageBoxVM As MessageBoxVM = New MessageBoxVM
    ''' <summary>
    ''' Tells OnSaveGeographicAreaPopup whether the open popup is adding an area (True, set by
    ''' OnAddNew) or editing the selected one (False, set by OnEditGeographicArea).
    ''' </summary>
    Private m_AddNew As Boolean = False
    ''' <summary>
    ''' The three shared caches are filled only while they are Nothing. The first instance in the
    ''' process loads them, and every later instance reuses them, keeping the state filter that was
    ''' in effect at that first load.
    ''' </summary>
    Public Shared Property TotalCounties As List(Of County)
    Public Shared Property TotalZipcodes As List(Of ZipCode)
    Public Shared Property TotalCities As List(Of String)

    Public Sub New()

        m_MessageBoxVM = New MessageBoxVM
        MessageBoxVM = m_MessageBoxVM
        HelpLink = Help.Geographic_Areas

        m_GeographicAreaModel = New Tormevo.Model.GeographicArea

        ' Only areas with IsActive set are shown. Removing an area marks it inactive instead of
        ' deleting it, so it disappears here on the next load.
        GeographicAreas = New ObservableCollection(Of Tormevo.Model.GeographicArea)( _
            Tormevo.Model.GeographicArea.GetAllGeographicArea().Where(Function(_c) _c.IsActive))

        ' Must run after GeographicAreas is assigned, because InitializeProperties reads its Count
        ' and its first item to choose the unit.
        InitializeProperties()

    End Sub

    ''' <summary>
    ''' Every definition returned by the model layer, reloaded on each InitializeProperties. It
    ''' supplies the IDs already in use and serves as the fallback source of an area's definitions
    ''' when editing.
    ''' </summary>
    Public Property GeographicAreaDefinitions As List(Of GeographicAreaDefinition)

    Public Property GeographicAreas() As ObservableCollection(Of Tormevo.Model.GeographicArea)
        Get
            Return m_GeographicAreas
        End Get
        Set(ByVal value As ObservableCollection(Of Tormevo.Model.GeographicArea))
            m_GeographicAreas = value
        End Set
    End Property

    Public Property AvailableCounties() As ObservableCollection(Of Object)
        Get
            Return m_AvailableCounties
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_AvailableCounties = value
            RaisePropertyChanged("AvailableCounties")
        End Set
    End Property

    Public Property AvailableZipcodes() As ObservableCollection(Of Object)
        Get
            Return m_AvailableZipcodes
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_AvailableZipcodes = value
            RaisePropertyChanged("AvailableZipcodes")
        End Set
    End Property

    ''' <summary>
    ''' Builds each list as the complement of the IDs used in GeographicAreaDefinitions. For
    ''' example, if definitions use county IDs 5 and 7 and TotalCounties holds 5, 6 and 7,
    ''' AvailableCounties ends up holding only county 6. Items are wrapped in new
    ''' GeographicAreaHelperClass objects, and assigning through the properties raises change
    ''' notifications.
    ''' </summary>
    Private Sub UpdateAvailableLists()
        ' Zipcode-based definitions contribute Nothing to the county list and county-based ones
        ' contribute Nothing to the zipcode list. That is harmless, because Contains is only asked
        ' about real IDs.
        Dim GeoAreaCountyIDList As List(Of Integer?) = GeographicAreaDefinitions.Select(Function(_GeoArea) _GeoArea.CountyID).ToList()
        Dim GeoAreaZipCodeIDList As List(Of Integer?) = GeographicAreaDefinitions.Select(Function(_GeoArea) _GeoArea.ZipCodeID).ToList()

        ' Counties are sorted by state and then by name. The zipcode lists below keep the order of
        ' TotalZipcodes.
        AvailableCounties = New ObservableCollection(Of Object) _
            ( _
                CType(TotalCounties.Where(Function(_County) Not GeoAreaCountyIDList.Contains(_County.ID)). _
                OrderBy(Function(_County) _County.State). _
                ThenBy(Function(_County) _County.CountyName). _
                Select(Function(_County) New GeographicAreaHelperClass With {.ID = _County.ID, .Name = _County.CountyName, .StateCode = _County.State}), _
                IEnumerable(Of Object)) _
            )

        AvailableZipcodes = New ObservableCollection(Of Object) _
            ( _
                CType(TotalZipcodes.Where(Function(_Zipcode) Not GeoAreaZipCodeIDList.Contains(_Zipcode.ID)). _
                Select(Function(_Zipcode) New GeographicAreaHelperClass With {.ID = _Zipcode.ID, .Name = _Zipcode.City, .Code = _Zipcode.Code, .CountyID = _Zipcode.CountyID, .StateCode = _Zipcode.State.Abbreviation}), _
                IEnumerable(Of Object)) _
            )

        ' Same filter and projection as AvailableZipcodes, but a separate collection of separate
        ' helper objects, so changes to one do not show in the other.
        UndefinedCityAndZipcodeList = New ObservableCollection(Of Object) _
        ( _
            CType(TotalZipcodes.Where(Function(_Zipcode) Not GeoAreaZipCodeIDList.Contains(_Zipcode.ID)). _
            Select(Function(_Zipcode) New GeographicAreaHelperClass With {.ID = _Zipcode.ID, .Name = _Zipcode.City, .Code = _Zipcode.Code, .CountyID = _Zipcode.CountyID, .StateCode = _Zipcode.State.Abbreviation}), _
            IEnumerable(Of Object)) _
        )

    End Sub

    ''' <summary>
    ''' Also called after every save and every deactivation so that the definitions, the unit and
    ''' the available lists match the current data.
    ''' </summary>
    Private Sub InitializeProperties()
        IsSlotVisible = SystemConfiguration.Current.VendorSlotUsage

        ' The list from GetAvailableStateList begins with a placeholder whose ID is 0, so
        ' StateIdList always holds 0 along with the configured state IDs.
        Dim StateIdList As List(Of Integer) = GetAvailableStateList.Select(Function(_State) _State.ID).ToList()

        If TotalCounties Is Nothing Then
            TotalCounties = County.GetAllCounties(StateIdList).ToList
        End If
        If TotalZipcodes Is Nothing Then
            TotalZipcodes = Model.ZipCode.GetAllZipcodes(StateIdList).ToList
        End If
        If TotalCities Is Nothing Then
            ' One label per distinct state and city pair, ordered by state ID and then city. For
            ' example, zipcodes in city Springfield with state abbreviation AB produce a single
            ' "[AB] Springfield" entry.
            TotalCities = TotalZipcodes.OrderBy(Function(_Item) _Item.StateID).ThenBy(Function(_Item) _Item.City).Select(Function(_Item) String.Format("[{0}] {1}", _Item.State.Abbreviation, _Item.City)).Distinct().ToList()
        End If

        ' The identity Select followed by ToList copies the result into a new list that the view
        ' model owns.
        GeographicAreaDefinitions = GeographicAreaDefinition.GetAllGeographicAreaDefinition.Select(Function(_C) _C).ToList
        m_IsCountyEnabled = True
        m_IsZipcodeEnabled = True

        ' The first active area decides the unit for the whole screen and the criteria are turned
        ' off. With no areas, the unit defaults to County.
        If GeographicAreas.Count > 0 Then
            IsEnabledCriteria = False
            m_GeographicAreaUnitID = GeographicAreas.Item(0).GeographicAreaUnitID
        Else
            IsEnabledCriteria = True
            m_GeographicAreaUnitID = GeographicAreaUnit.County
        End If

        ' Assignments go through the properties so that validation and notifications run. In the
        ' zipcode branch, IsCounty = False can add a transient error while both flags are False,
        ' and the following IsZipcode = True clears it again.
        If m_GeographicAreaUnitID = GeographicAreaUnit.County Then
            IsCountyVisible = True
            IsZipcodeVisible = False
            IsCounty = True
            IsZipcode = False
        Else
            IsZipcodeVisible = True
            IsCountyVisible = False
            IsCounty = False
            IsZipcode = True
        End If

        UpdateAvailableLists()

    End Sub

    Public Property IsEnabledCriteria As Boolean
        Get
            Return m_IsEnabledCriteria
        End Get
        Set(ByVal value As Boolean)
            m_IsEnabledCriteria = value
            RaisePropertyChanged("IsEnabledCriteria")
        End Set
    End Property

    Public Property IsSlotVisible() As Boolean
        Get
            Return m_IsSlotVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsSlotVisible = value
            RaisePropertyChanged("IsSlotVisible")
        End Set
    End Property

    ''' <summary>
    ''' Writing this property directly changes only the stored unit. The visibility flags and
    ''' IsCounty or IsZipcode are not touched, and no change is raised.
    ''' </summary>
    Public Property GeographicAreaUnitID() As Integer
        Get
            Return m_GeographicAreaUnitID
        End Get
        Set(ByVal value As Integer)
            m_GeographicAreaUnitID = value
        End Set
    End Property

    ''' <summary>
    ''' Setting True switches the unit to County and shows the county part. Setting False changes
    ''' neither the unit nor the visibility. Validation then reports an error when both IsCounty and
    ''' IsZipcode are False.
    ''' </summary>
    Public Property IsCounty As Boolean
        Get
            Return m_IsCounty
        End Get
        Set(ByVal value As Boolean)
            ClearValidationErrors("GeographicAreaUnit")
            m_IsCounty = value
            If (value = True) Then
                m_GeographicAreaUnitID = GeographicAreaUnit.County
                IsCountyVisible = True
                IsZipcodeVisible = False
            End If

            Validate("GeographicAreaUnit")

            RaisePropertyChanged("IsCounty")
        End Set
    End Property

    Public Property IsCountyEnabled As Boolean
        Get
            Return m_IsCountyEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsCountyEnabled = value
            RaisePropertyChanged("IsCountyEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Mirror of IsCounty. True switches the unit to Zipcode and shows the zipcode part, and False
    ''' only clears the flag before validation.
    ''' </summary>
    Public Property IsZipcode As Boolean
        Get
            Return m_IsZipcode
        End Get
        Set(ByVal value As Boolean)
            ClearValidationErrors("GeographicAreaUnit")

            m_IsZipcode = value
            If (value = True) Then
                m_GeographicAreaUnitID = GeographicAreaUnit.Zipcode
                IsZipcodeVisible = True
                IsCountyVisible = False
            End If

            Validate("GeographicAreaUnit")

            RaisePropertyChanged("IsZipcode")
        End Set
    End Property
    Public Property IsZipCodeEnabled As Boolean
        Get
            Return m_IsZipcodeEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsZipcodeEnabled = value
            RaisePropertyChanged("IsZipCodeEnabled")
        End Set
    End Property

    Public Property IsCountyVisible As Boolean
        Get
            Return m_IsCountyVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsCountyVisible = value
            RaisePropertyChanged("IsCountyVisible")
        End Set
    End Property

    Public Property IsZipcodeVisible As Boolean
        Get
            Return m_IsZipcodeVisible
        End Get

        Set(ByVal value As Boolean)
            m_IsZipcodeVisible = value
            RaisePropertyChanged("IsZipcodeVisible")
        End Set
    End Property


    ''' <summary>
    ''' Counts the list built by the most recent UpdateAvailableLists call.
    ''' </summary>
    Public ReadOnly Property UndefinedCountyCount As Integer
        Get
            Return m_AvailableCounties.Count()
        End Get
    End Property

    Public ReadOnly Property UndefinedZipcodeCount As Integer
        Get
            Return m_AvailableZipcodes.Count()
        End Get
    End Property

    Public Property UndefinedCityAndZipcodeList() As ObservableCollection(Of Object)
        Get
            Return m_UndefinedCityAndZipcodeList
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_UndefinedCityAndZipcodeList = value
            RaisePropertyChanged("UndefinedCityAndZipcodeList")
        End Set
    End Property

    Public Property GeographicArea As GeographicArea
        Get
            Return m_GeographicArea
        End Get
        Set(ByVal value As GeographicArea)
            m_GeographicArea = value
            RaisePropertyChanged("GeographicArea")
        End Set
    End Property

    Public Property SelectedGeographicAreaModel As Tormevo.Model.GeographicArea
        Get
            Return m_SelectedGeographicAreaModel
        End Get
        Set(ByVal value As Tormevo.Model.GeographicArea)
            m_SelectedGeographicAreaModel = value
            RaisePropertyChanged("SelectedGeographicAreaModel")
        End Set
    End Property

    ''' <summary>
    ''' Edit and remove both act on SelectedGeographicAreaModel and dereference it, so they rely on
    ''' this being True.
    ''' </summary>
    Public ReadOnly Property IsGeographicAreaSelected() As Boolean
        Get
            Return (Me.SelectedGeographicAreaModel IsNot Nothing)
        End Get
    End Property

    ' '' Commands

    Public ReadOnly Property AddNewCommand As ICommand
        Get
            ' A new RelayCommand is created on each read. Add, edit and remove can execute only
            ' when the user has update access to ClinicConfiguration, while cancel has no
            ' condition.
            Return New RelayCommand(AddressOf OnAddNew, Function(o) SecurityManager.HasUpdateAccess(SecurityPermissions.ClinicConfiguration))
        End Get
    End Property
    Public ReadOnly Property RemoveGeographicAreaCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveGeographicArea, Function(o) SecurityManager.HasUpdateAccess(SecurityPermissions.ClinicConfiguration))
        End Get
    End Property
    Public ReadOnly Property EditGeographicAreaCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditGeographicArea, Function(o) SecurityManager.HasUpdateAccess(SecurityPermissions.ClinicConfiguration))
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Without the GeographicAreaStates setting, the result is a one-element default list. With the
    ''' setting, its value is split on semicolons and each part is parsed, so "6;12" gives 6 and 12,
    ''' and any non-numeric or empty part, such as one left by a trailing semicolon, makes
    ''' Integer.Parse throw.
    ''' </summary>
    Public Function GetGeographicAreaStatesList() As List(Of Integer)
        Dim lstGeographicArea As List(Of Integer) = New List(Of Integer)({36})

        If SystemConfiguration.Current.GeographicAreaStates IsNot Nothing Then
            lstGeographicArea = (SystemConfiguration.Current.GeographicAreaStates.Split(";").ToList.ConvertAll(Of Integer)(Function(x) Integer.Parse(x))).ToList
        End If

        Return lstGeographicArea
    End Function

    Public Function GetAvailableStateList() As List(Of StateVM)
        Dim StateLst As List(Of StateVM)
        ' The codes are matched against each state's FIPSCode, and the setting is re-read and
        ' re-parsed for every state checked. Matching names are upper-cased.
        StateLst = ConfigurationVM.AddressStates.Where(Function(_Item) GetGeographicAreaStatesList().Contains(_Item.FIPSCode)).Select( _
            Function(_Item) New StateVM With {.ID = _Item.ID, .Name = _Item.Name.ToUpper(), .Abbreviation = _Item.Abbreviation}).ToList()
        Dim StateViewModelList As New List(Of StateVM)
        ' The placeholder with ID 0 and an empty name always comes first, ahead of the matching
        ' states in AddressStates order.
        StateViewModelList.Add(New StateVM With {.ID = 0, .Name = "", .Abbreviation = "Display all state"})
        For Each _state In StateLst
            StateViewModelList.Add(_state)
        Next
        Return StateViewModelList
    End Function

    ''' <summary>
    ''' Only "GeographicAreaUnit" has a rule: at least one of IsCounty or IsZipcode must be True.
    ''' Errors for the given name are cleared first, so repeated calls never stack up duplicates.
    ''' </summary>
    Private Sub Validate(propertyName As String)
        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "GeographicAreaUnit") Then
            If Not m_IsCounty AndAlso Not m_IsZipcode Then
                AddValidationError("GeographicAreaUnit", StringTable.VendorGeographicAreas.ValidationErrorMessages.GeographicAreaUnit, MessageType.Erratum)
            End If

        End If
    End Sub
    ''' <summary>
    ''' The setters already validate, so this runs Validate only when the unit has not been checked
    ''' yet.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("GeographicAreaUnit") Then Validate("GeographicAreaUnit")
    End Sub

    ''' <summary>
    ''' Opens the popup only while the view model is valid, and otherwise shows the error summary.
    ''' The popup gets a fresh model and the same AvailableCounties and AvailableZipcodes instances
    ''' as this view model. The zipcode unit enables the city and county inputs and shows the
    ''' zipcode multi-select, while the county unit shows only the county multi-select.
    ''' </summary>
    Private Sub OnAddNew(NavigateTo As Object)
        CheckPreSaveValidation()

        If IsValid Then
            m_AddNew = True

            IsValidationErrorSummaryVisible = False
            Me.GeographicArea = New GeographicArea(Me, New Tormevo.Model.GeographicArea)

            Me.GeographicArea.AvailableCounties = AvailableCounties
            Me.GeographicArea.AvailableZipcodes = AvailableZipcodes

            If IsZipcode Then
                m_GeographicArea.IsCityEnabled = True
                m_GeographicArea.IsCountyEnabled = True
                m_GeographicArea.IsMultiSelectZipcodeVisible = True
                m_GeographicArea.IsMultiSelectCountyVisible = False
            ElseIf IsCounty Then
                m_GeographicArea.IsMultiSelectZipcodeVisible = False
                m_GeographicArea.IsMultiSelectCountyVisible = True
            End If
            m_GeographicArea.AppPermissionCode = 20078
            Me.GeographicArea.MessageBoxVM = MessageBoxVM
            Me.GeographicArea.ShowPopup = True

            ' The popup's save and cancel buttons call back into this view model, which applies
            ' the result or only hides the popup.
            AddHandler Me.GeographicArea.SaveButtonPressed, AddressOf OnSaveGeographicAreaPopup
            AddHandler Me.GeographicArea.CancelButtonPressed, AddressOf OnCancelGeographicAreaPopup
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

    ''' <summary>
    ''' On an edit, the selected model is swapped for the popup's model at the same index, so the
    ''' order is kept: a selection at index 2 is removed and the new model is inserted at 2. On an
    ''' add, the popup's model is appended. When neither case applies, the list is left unchanged.
    ''' </summary>
    Private Sub OnSaveGeographicAreaPopup()
        If SelectedGeographicAreaModel IsNot Nothing AndAlso Not m_AddNew Then
            Dim ind As Integer = GeographicAreas.IndexOf(SelectedGeographicAreaModel)
            GeographicAreas.Remove(SelectedGeographicAreaModel)
            GeographicAreas.Insert(ind, Me.GeographicArea.GeographicAreaModel)
        ElseIf m_AddNew Then
            GeographicAreas.Add(Me.GeographicArea.GeographicAreaModel)
        End If

        Me.GeographicArea.ShowPopup = False
        RaisePropertyChanged("GeographicAreas")
        ' Reloads the definitions so that the IDs the popup just used drop out of the available
        ' lists.
        InitializeProperties()
    End Sub

    ''' <summary>
    ''' The edit popup works on a copy, so hiding it leaves the selected area unchanged. Raising the
    ''' change refreshes bindings on the selection.
    ''' </summary>
    Private Sub OnCancelGeographicAreaPopup()
        Me.GeographicArea.ShowPopup = False
        RaisePropertyChanged("SelectedGeographicAreaModel")
    End Sub

    ''' <summary>
    ''' Requires SelectedGeographicAreaModel to be set, because it is both copied and read for its
    ''' ID. The popup edits the copy, and OnSaveGeographicAreaPopup later swaps it in.
    ''' </summary>
    Private Sub OnEditGeographicArea(NavigateTo As Object)
        Dim geo As Tormevo.Model.GeographicArea
        Dim geoAreaDef As ICollection(Of GeographicAreaDefinition)
        m_AddNew = False
        geo = Tormevo.Model.GeographicArea.Copy(SelectedGeographicAreaModel)

        Me.GeographicArea = New GeographicArea(Me, geo)
        ' Uses the copy's own definitions when it has any. Otherwise it uses the cached
        ' definitions whose GeographicAreaID equals the selected area's ID.
        geoAreaDef = If(geo.GeographicAreaDefinitions.Any, geo.GeographicAreaDefinitions, GeographicAreaDefinitions.Where(Function(x) x.GeographicAreaID = SelectedGeographicAreaModel.ID).ToList)

        If m_GeographicAreaUnitID = GeographicAreaUnit.County Then
            Dim countyIDList As List(Of Integer?) = geoAreaDef.Select(Function(_GAD) _GAD.CountyID).ToList()

            ' Selected counties are rebuilt from TotalCounties by ID, so a definition whose county
            ' is not in the cache does not appear.
            Me.GeographicArea.SelectedCounties = New ObservableCollection(Of Object)( _
                TotalCounties.Where(Function(_County) countyIDList.Contains(_County.ID)). _
                    Select(Function(_County) New GeographicAreaHelperClass With {.ID = _County.ID, .Name = _County.CountyName, .Code = Nothing, .StateCode = _County.State}).ToList)
        Else

            Dim ZipCodeIDList As List(Of Integer?) = geoAreaDef.Select(Function(_GAD) _GAD.ZipCodeID).ToList()
            ' Unlike the available list, which shows the city, selected zipcode items use the zip
            ' code itself as Name and carry no CountyID.
            Me.GeographicArea.SelectedZipcodes = New ObservableCollection(Of Object) _
                        ( _
                            CType(TotalZipcodes.Where(Function(_Zipcode) ZipCodeIDList.Contains(_Zipcode.ID)). _
                            Select(Function(_Zipcode) New GeographicAreaHelperClass With {.ID = _Zipcode.ID, .Name = _Zipcode.Code, .StateCode = _Zipcode.State.Abbreviation}), _
                            IEnumerable(Of Object)) _
                        )

        End If

        Me.GeographicArea.AvailableCounties = AvailableCounties
        Me.GeographicArea.AvailableZipcodes = AvailableZipcodes

        If IsZipcode Then
            Me.GeographicArea.IsCityEnabled = True
            Me.GeographicArea.IsCountyEnabled = True
            Me.GeographicArea.IsMultiSelectZipcodeVisible = True
            Me.GeographicArea.IsMultiSelectCountyVisible = False
        ElseIf IsCounty Then
            Me.GeographicArea.IsMultiSelectZipcodeVisible = False
            Me.GeographicArea.IsMultiSelectCountyVisible = True
        End If

        Me.GeographicArea.AppPermissionCode = 20078
        Me.GeographicArea.MessageBoxVM = MessageBoxVM
        Me.GeographicArea.ShowPopup = True
        ' Reset after the selections are filled in, so that setting up the popup does not count as
        ' a user change.
        Me.GeographicArea.PageIsDirty = False
        AddHandler Me.GeographicArea.SaveButtonPressed, AddressOf OnSaveGeographicAreaPopup
        AddHandler Me.GeographicArea.CancelButtonPressed, AddressOf OnCancelGeographicAreaPopup
    End Sub

    Private Sub OnRemoveGeographicArea(NavigateTo As Object)
        ' A non-empty vendor name means a peer group uses the area. The user is then only told
        ' about it and nothing is removed.
        Dim VendorName As String = PeerGroup.CheckGeographicAreaForPeerGroup(SelectedGeographicAreaModel.ID)
        If VendorName <> "" Then

            Dim sMsg As String = String.Format(StringTable.VendorGeographicAreas.PromptMessages.GeographicAreaUsedInPeerGroup, SelectedGeographicAreaModel.Name, VendorName)
            ShowMessageBox(sMsg, "Remove Geographic Area", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
        Else
            ' The selected model is passed as the message box parameter, and OnMessageBoxOkcancel
            ' handles the answer.
            ShowMessageBox(StringTable.VendorGeographicAreas.PromptMessages.GeographicAreaDeleteConfirmation, "Remove Geographic Area", MessageBoxButton.OkCancel, MessageBoxImage.Information, SelectedGeographicAreaModel, AddressOf OnMessageBoxOkcancel, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Acts only when a parameter came back and the answer was Ok. It deactivates
    ''' SelectedGeographicAreaModel, not the passed parameter, saves it, drops it from the list and
    ''' recomputes everything through InitializeProperties.
    ''' </summary>
    Public Sub OnMessageBoxOkcancel(Param As MessageBoxButtonPressedEventArgs)
        If Param.PassedParameter IsNot Nothing Then
            If (Param.Result = MessageBoxResult.Ok) Then
                SelectedGeographicAreaModel.IsActive = False
                SelectedGeographicAreaModel.Save()
                GeographicAreas.Remove(SelectedGeographicAreaModel)
                RaisePropertyChanged("GeographicAreas")
                InitializeProperties()
            End If
        End If
    End Sub

    Private Sub OnCancel(NavigateTo As Object)
        ' Going back is left to whatever handles the published navigation event, and the event
        ' carries no payload.
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub

    ''' <summary>
    ''' Backing fields of the GeographicAreas, AvailableCounties, AvailableZipcodes and
    ''' SelectedGeographicAreaModel properties. They are declared after the methods but behave like
    ''' the fields at the top of the class.
    ''' </summary>
    Private m_GeographicAreas As ObservableCollection(Of Tormevo.Model.GeographicArea)
    Private m_AvailableCounties As ObservableCollection(Of Object)
    Private m_AvailableZipcodes As ObservableCollection(Of Object)
    Private m_SelectedGeographicAreaModel As Tormevo.Model.GeographicArea
End Class
