' Backs an edit popup for one vendor geographic area. It wraps a Tormevo.Model.GeographicArea,
' exposes its name, slot count and active flag, and lets the user pick counties or zipcodes from
' lists held by the owning VendorGeographicAreas. A chosen state, county or city is written into a
' GeographicAreaFilter, and each change raises property-changed for the computed lists so bound
' views read them again with the new filter. Edits set PageIsDirty and call Validate, which
' records errors per property name. OnSave checks everything, turns the chosen counties or
' zipcodes into GeographicAreaDefinition rows, saves the model and raises SaveButtonPressed, while
' OnCancel either closes at once or asks whether to discard or save.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports Tormevo.Model
Imports System.ComponentModel

''' <summary>
''' PageIsDirty and ShowMessageBox, reached through Me, are inherited from ViewModelBase, as is the
''' CheckPreSaveValidation this class overrides.
''' </summary>
Public Class GeographicArea
    Inherits ViewModelBase


#Region " Member Variables "

    Private m_ID As Integer
    Private m_Name As String
    Private m_Slots As Nullable(Of Integer)
    Private m_VendorCount As Integer
    Private m_ParticipantCount As Integer
    Private m_ParticipantsToVendors As Integer
    Private m_IsActive As Boolean
    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Owning list view model that supplies the state, county, city and zipcode lists and the
    ''' GeographicAreaUnitID, which decides on save whether county or zipcode definitions are built.
    ''' </summary>
    Private m_VendorGeographicAreas As VendorGeographicAreas
    Private m_IsMultiSelectZipcodeVisible As Boolean
    Private m_IsMultiSelectCountyVisible As Boolean
    ''' <summary>
    ''' Filled once by FillCountyAndCity and Nothing until then, so Counties returns Nothing before
    ''' county or city mode is first enabled.
    ''' </summary>
    Private m_Counties As ObservableCollection(Of CountyVM)
    Private m_Cities As ObservableCollection(Of String)
    Private m_County As CountyVM
    Private m_City As String
    ''' <summary>
    ''' Holds the current state abbreviation, county ID and city. The filtered getters read it each
    ''' time they are evaluated, so setters update it before raising the matching notifications.
    ''' </summary>
    Private m_Filter As GeographicAreaFilter
    Private m_IsCountyEnabled As Boolean
    Private m_IsCityEnabled As Boolean
    Private m_IsCountySelected As Boolean
    Private m_IsCitySelected As Boolean
    Private m_IsCountyDDLEnabled As Boolean
    Private m_IsCityDDLEnabled As Boolean

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The parent is stored before InitializeProperties because the list getters read it, and the
    ''' model argument replaces the default instance from the field initializer before
    ''' InitializeProperties reads its Slots.
    ''' </summary>
    Public Sub New(ByRef VendorGeographicAreas As VendorGeographicAreas, VendorGeographicAreaModel As Tormevo.Model.GeographicArea)
        m_VendorGeographicAreas = VendorGeographicAreas
        ListenforErrorChanges = True
        m_GeographicArea = VendorGeographicAreaModel

        m_Filter = New GeographicAreaFilter
        InitializeProperties()

        ' Handlers attach to the collection instances that exist now. If SelectedZipcodes or
        ' SelectedCounties is later replaced through its setter, the new collection has no handler
        ' and only the setter's own validation runs.
        AddHandler DirectCast(SelectedZipcodes, INotifyCollectionChanged).CollectionChanged, AddressOf OnSelectedZipCodesCollectionChanged
        AddHandler DirectCast(SelectedCounties, INotifyCollectionChanged).CollectionChanged, AddressOf OnSelectedCountiesCollectionChanged
    End Sub

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Detaches the handlers added in the constructor so the selection collections no longer hold a
    ''' reference to this view model through their event lists.
    ''' </summary>
    Public Overrides Sub Unload()
        MyBase.Unload()

        RemoveHandler SelectedZipcodes.CollectionChanged, AddressOf OnSelectedZipCodesCollectionChanged
        RemoveHandler SelectedCounties.CollectionChanged, AddressOf OnSelectedCountiesCollectionChanged
    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' SaveButtonPressed is raised only by OnSave after a successful save; CancelButtonPressed only
    ''' when the discard prompt is answered No.
    ''' </summary>
    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()

#End Region

#Region " Properties "

    ''' <summary>
    ''' Starts from SystemConfiguration.Current.VendorSlotUsage, and CheckPreSaveValidation only
    ''' checks Slots while this is True.
    ''' </summary>
    Public Property IsSlotVisible As Boolean
        Get
            Return m_IsSlotVisible
        End Get
        Set(value As Boolean)
            m_IsSlotVisible = value
            RaisePropertyChanged("IsSlotVisible")
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes straight through to the model; OnSave replaces the whole collection with
    ''' the rows it builds from the current selection.
    ''' </summary>
    Public Property GeographicAreaDefinitions() As ICollection(Of GeographicAreaDefinition)
        Get
            Return m_GeographicArea.GeographicAreaDefinitions
        End Get
        Set(value As ICollection(Of GeographicAreaDefinition))
            m_GeographicArea.GeographicAreaDefinitions = value

            RaisePropertyChanged("GeographicAreaDefinitions")
        End Set
    End Property
    ''' <summary>
    ''' Replaced by the constructor argument, and after a save by the object Save returns.
    ''' </summary>
    Private m_GeographicArea As Tormevo.Model.GeographicArea = New Tormevo.Model.GeographicArea()
    Private m_GeographicAreaDefintionList As New ObservableCollection(Of GeographicAreaDefinition)
    Public Property GeographicAreaModel() As Tormevo.Model.GeographicArea
        Get
            Return m_GeographicArea
        End Get
        Set(value As Tormevo.Model.GeographicArea)
            m_GeographicArea = value

            RaisePropertyChanged("GeographicAreaModel")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    ''' <summary>
    ''' Writes the model directly with no change notification. An ID of 0 is what Validate treats as
    ''' a new area when it checks for duplicate names.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_GeographicArea.ID
        End Get
        Set(ByVal value As Integer)
            m_GeographicArea.ID = value
        End Set
    End Property
    ''' <summary>
    ''' OnSave sets the model's IsActive to True whatever was assigned here.
    ''' </summary>
    Public Property IsActive() As Boolean
        Get
            Return m_GeographicArea.IsActive
        End Get
        Set(value As Boolean)
            m_GeographicArea.IsActive = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new collection from the parent on every read, so each re-read hands the binding a
    ''' fresh list.
    ''' </summary>
    Public ReadOnly Property AvailableStates As ObservableCollection(Of StateVM)
        Get
            Return New ObservableCollection(Of StateVM)(m_VendorGeographicAreas.GetAvailableStateList())
        End Get
    End Property
    ''' <summary>
    ''' The state picker is shown only when the parent lists more than one state; with zero or one
    ''' it is collapsed.
    ''' </summary>
    Public ReadOnly Property StateVisibility As System.Windows.Visibility
        Get
            If Me.m_VendorGeographicAreas.GetGeographicAreaStatesList.Count > 1 Then
                Return System.Windows.Visibility.Visible
            Else
                Return System.Windows.Visibility.Collapsed
            End If
        End Get
    End Property
    ''' <summary>
    ''' Nothing or a StateVM with ID 0 clears the state filter, and any other state sets it to its
    ''' abbreviation. Choosing a state whose Abbreviation is "TX" makes AvailableCounties,
    ''' AvailableZipcodes and Counties keep only "TX" entries, and Cities switch to the state-built
    ''' list. Each change marks the page dirty.
    ''' </summary>
    Public Property SelectedState() As StateVM
        Get
            Return m_SelectedState
        End Get
        Set(ByVal value As StateVM)
            m_SelectedState = value
            RaisePropertyChanged("SelectedState")

            If value Is Nothing Then
                m_Filter.State = Nothing
            ElseIf value.ID = 0 Then
                m_Filter.State = Nothing
            Else
                m_Filter.State = value.Abbreviation
            End If


            RaisePropertyChanged("AvailableCounties")
            RaisePropertyChanged("AvailableZipcodes")
            RaisePropertyChanged("Cities")
            RaisePropertyChanged("Counties")

            Me.PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Rebuilt from the parent on every read, so a value passed to the setter lasts only until the
    ''' next get. With a state filter set, every item is cast to GeographicAreaHelperClass and
    ''' compared on StateCode.
    ''' </summary>
    Public Property AvailableCounties() As ObservableCollection(Of Object)
        Get
            m_AvailableCounties =
                New ObservableCollection(Of Object)(Me.m_VendorGeographicAreas.AvailableCounties.Select(Function(_Item) _Item))
            If m_Filter.State IsNot Nothing Then
                m_AvailableCounties =
                    New ObservableCollection(Of Object)(m_AvailableCounties.Where(Function(_Item) (CType(_Item, GeographicAreaHelperClass).StateCode = m_Filter.State)))
            End If

            Return m_AvailableCounties
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_AvailableCounties = value
            RaisePropertyChanged("AvailableCounties")
            RaisePropertyChanged("UndefinedCountyCount")
        End Set
    End Property
    ''' <summary>
    ''' The setter validates only while the county multi-select is shown, the same rule the
    ''' collection-changed handler follows.
    ''' </summary>
    Public Property SelectedCounties() As ObservableCollection(Of Object)
        Get
            Return m_SelectedCounties
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_SelectedCounties = value
            If IsMultiSelectCountyVisible() Then
                Validate("SelectedCounties")

            End If
            RaisePropertyChanged("SelectedCounties")
        End Set
    End Property
    ''' <summary>
    ''' Applies the filters in turn: state, then county ID, then city, each narrowing the previous
    ''' result. With state "TX" and CountyID 5, only items whose StateCode is "TX" and whose
    ''' CountyID is 5 remain. The city test is exact string equality with SelectedCity's value.
    ''' </summary>
    Public Property AvailableZipcodes() As ObservableCollection(Of Object)
        Get
            m_AvailableZipCodes =
    New ObservableCollection(Of Object)(Me.m_VendorGeographicAreas.AvailableZipcodes.Select(Function(_Item) _Item))
            If m_Filter.State IsNot Nothing Then
                m_AvailableZipCodes =
    New ObservableCollection(Of Object)(m_AvailableZipCodes.Where(Function(_Item) (CType(_Item, GeographicAreaHelperClass).StateCode = m_Filter.State)))
            End If

            If m_Filter.CountyID.HasValue Then
                m_AvailableZipCodes =
    New ObservableCollection(Of Object)(
    m_AvailableZipCodes.Where(Function(_Item) (CType(_Item, GeographicAreaHelperClass).CountyID = m_Filter.CountyID.Value)))
            End If

            If m_Filter.City IsNot Nothing Then
                m_AvailableZipCodes =
    New ObservableCollection(Of Object)(
    m_AvailableZipCodes.Where(Function(_Item) (CType(_Item, GeographicAreaHelperClass).City = m_Filter.City)))
            End If

            Return m_AvailableZipCodes
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_AvailableZipCodes = value
            RaisePropertyChanged("AvailableZipcodes")
            RaisePropertyChanged("UndefinedZipcodeCount")
        End Set
    End Property
    Public Property SelectedZipcodes() As ObservableCollection(Of Object)
        Get
            Return m_SelectedZipcodes
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_SelectedZipcodes = value
            ' Validated on every assignment, whichever multi-select is shown.
            Validate("SelectedZipcodes")
            RaisePropertyChanged("SelectedZipcodes")
        End Set
    End Property
    ''' <summary>
    ''' Marks the page dirty, writes the model, then validates. For a new area each assignment loads
    ''' every stored area from the vendor data service to check the name.
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_GeographicArea.Name
        End Get
        Set(value As String)
            PageIsDirty = True
            m_GeographicArea.Name = value
            Validate("Name")
        End Set
    End Property
    ''' <summary>
    ''' Nothing is accepted into the model, but Validate then records the Slots error.
    ''' </summary>
    Public Property Slots As Integer?
        Get
            Return m_GeographicArea.Slots
        End Get
        Set(value As Integer?)
            PageIsDirty = True
            m_GeographicArea.Slots = value

            Validate("Slots")
        End Set
    End Property
    ''' <summary>
    ''' Enabling fills the county and city lists if they are still empty. Disabling leaves the lists
    ''' and the filter as they are.
    ''' </summary>
    Public Property IsCountyEnabled() As Boolean
        Get
            Return m_IsCountyEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsCountyEnabled = value
            If value Then
                FillCountyAndCity()
            End If
            RaisePropertyChanged("IsCountyEnabled")
        End Set
    End Property
    Public Property IsCityEnabled() As Boolean
        Get
            Return m_IsCityEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsCityEnabled = value
            If value Then
                FillCountyAndCity()
            End If
            RaisePropertyChanged("IsCityEnabled")
        End Set
    End Property
    Public Property IsCountyDDLEnabled() As Boolean
        Get
            Return m_IsCountyDDLEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsCountyDDLEnabled = value
            RaisePropertyChanged("IsCountyDDLEnabled")
        End Set
    End Property
    Public Property IsCityDDLEnabled() As Boolean
        Get
            Return m_IsCityDDLEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsCityDDLEnabled = value
            RaisePropertyChanged("IsCityDDLEnabled")
        End Set
    End Property
    ''' <summary>
    ''' County and city modes switch the two drop-downs opposite ways, so only one is enabled at a
    ''' time. Turning county mode off clears the county filter and SelectedCounty, which makes
    ''' AvailableZipcodes reread without the county filter. Validate has no case for "IsSelected",
    ''' so that call only clears errors under that name and raises a notification.
    ''' </summary>
    Public Property IsCountySelected() As Boolean
        Get
            Return m_IsCountySelected
        End Get
        Set(ByVal value As Boolean)
            m_IsCountySelected = value

            Validate("IsSelected")
            If value Then
                IsCityDDLEnabled = False
                IsCountyDDLEnabled = True
            Else
                m_Filter.CountyID = Nothing
                SelectedCounty = Nothing
            End If
            RaisePropertyChanged("IsCountySelected")
        End Set
    End Property
    ''' <summary>
    ''' Mirrors IsCountySelected: turning city mode off clears the city filter and SelectedCity,
    ''' which makes AvailableZipcodes reread.
    ''' </summary>
    Public Property IsCitySelected() As Boolean
        Get
            Return m_IsCitySelected
        End Get
        Set(ByVal value As Boolean)
            m_IsCitySelected = value

            Validate("IsSelected")

            If value Then
                IsCityDDLEnabled = True
                IsCountyDDLEnabled = False
            Else
                m_Filter.City = Nothing
                SelectedCity = Nothing
            End If
            RaisePropertyChanged("IsCitySelected")
        End Set
    End Property
    ''' <summary>
    ''' With a state filter, returns a new list holding only that state's counties, sorted by county
    ''' name. Otherwise it returns the stored list, which may be Nothing; the Nothing check keeps
    ''' the filter from running on an empty field.
    ''' </summary>
    Public Property Counties() As ObservableCollection(Of CountyVM)
        Get
            If m_Filter.State IsNot Nothing AndAlso m_Counties IsNot Nothing Then
                Return New ObservableCollection(Of CountyVM)(m_Counties.OrderBy(Function(_Item) _Item.CountyName).Where(Function(_Item) _Item.State = m_Filter.State).OrderBy(Function(_Item) _Item.CountyName).ToList())
            Else
                Return m_Counties
            End If
        End Get
        Set(ByVal value As ObservableCollection(Of CountyVM))
            m_Counties = value
            RaisePropertyChanged("Counties")
        End Set
    End Property
    ''' <summary>
    ''' Copies the county's ID into the filter before raising AvailableZipcodes, so the refreshed
    ''' list is already narrowed. Picking a county whose ID is 12 leaves only zipcodes whose
    ''' CountyID is 12.
    ''' </summary>
    Public Property SelectedCounty() As CountyVM
        Get
            Return m_County
        End Get
        Set(ByVal value As CountyVM)
            m_County = value
            If m_County Is Nothing Then
                m_Filter.CountyID = Nothing
            Else
                m_Filter.CountyID = m_County.ID
            End If

            RaisePropertyChanged("AvailableZipcodes")
            RaisePropertyChanged("SelectedCounty")
        End Set
    End Property
    ''' <summary>
    ''' With a state filter, entries come from VendorGeographicAreas.TotalZipcodes and are formatted
    ''' as "[abbreviation] city". Distinct runs after formatting, so two "TX" zipcodes in Austin
    ''' give a single "[TX] Austin". Without a state filter, the plain list from TotalCities is
    ''' returned.
    ''' </summary>
    Public Property Cities() As ObservableCollection(Of String)
        Get
            If m_Filter.State IsNot Nothing Then
                Return New ObservableCollection(Of String)(VendorGeographicAreas.TotalZipcodes.Where(Function(_Item) _Item.State.Abbreviation = m_Filter.State).OrderBy(Function(_Item) _Item.StateID).ThenBy(Function(_Item) _Item.City).Select(Function(_Item) String.Format("[{0}] {1}", _Item.State.Abbreviation, _Item.City)).Distinct())
            Else
                Return m_Cities
            End If

        End Get
        Set(ByVal value As ObservableCollection(Of String))
            m_Cities = value
            RaisePropertyChanged("Cities")
        End Set
    End Property
    ''' <summary>
    ''' The chosen text goes into the filter unchanged, and AvailableZipcodes compares it against
    ''' each zipcode's City.
    ''' </summary>
    Public Property SelectedCity() As String
        Get
            Return m_City
        End Get
        Set(ByVal value As String)
            m_City = value
            If value Is Nothing Then
                m_Filter.City = Nothing
            Else
                m_Filter.City = value
            End If
            RaisePropertyChanged("SelectedCity")
            RaisePropertyChanged("AvailableZipcodes")

        End Set
    End Property
    ''' <summary>
    ''' Chooses whether SelectedCounties is validated by the setter, the change handler and
    ''' CheckPreSaveValidation.
    ''' </summary>
    Public Property IsMultiSelectCountyVisible() As Boolean
        Get
            Return m_IsMultiSelectCountyVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsMultiSelectCountyVisible = value
            RaisePropertyChanged("IsMultiSelectCountyVisible")
        End Set
    End Property
    ''' <summary>
    ''' Chooses whether the change handler and CheckPreSaveValidation validate SelectedZipcodes.
    ''' </summary>
    Public Property IsMultiSelectZipcodeVisible() As Boolean
        Get
            Return m_IsMultiSelectZipcodeVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsMultiSelectZipcodeVisible = value
            RaisePropertyChanged("IsMultiSelectZipcodeVisible")
        End Set
    End Property

    Private m_SelectedState As StateVM
    Private m_TempSelected As New ObservableCollection(Of Object)
    Private m_TempAvailable As New ObservableCollection(Of Object)
    Private m_AvailableCounties As New ObservableCollection(Of Object)
    Private m_SelectedCounties As New ObservableCollection(Of Object)
    Private m_AvailableZipCodes As New ObservableCollection(Of Object)
    Private m_SelectedZipcodes As New ObservableCollection(Of Object)
    Private m_IsSlotVisible As Boolean = SystemConfiguration.Current.VendorSlotUsage


#End Region

#Region " Commands "

    ''' <summary>
    ''' Each read makes a new RelayCommand bound to OnSave. The same pattern applies to the cancel
    ''' and item commands.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnCancel)
        End Get
    End Property
    Public ReadOnly Property ItemCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnItem)
        End Get
    End Property

#End Region

#Region " Command Handlers "

    ''' <summary>
    ''' Any item action only marks the page dirty, so a later cancel asks for confirmation.
    ''' </summary>
    Private Sub OnItem(ByVal Obj As Object)
        PageIsDirty = True
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Builds each list only when it is still Nothing, so enabling county or city mode again keeps
    ''' the existing lists. Counties are sorted by state and then by county name. The two
    ''' notifications are raised on every call.
    ''' </summary>
    Private Sub FillCountyAndCity()
        If m_Counties Is Nothing Then
            Dim _TempCollection =
                    From _Item In VendorGeographicAreas.TotalCounties
                    Order By _Item.State, _Item.CountyName
                    Select New CountyVM(_Item)

            m_Counties = New ObservableCollection(Of CountyVM)(_TempCollection.ToList())

        End If


        If m_Cities Is Nothing Then
            m_Cities = New ObservableCollection(Of String)(VendorGeographicAreas.TotalCities)
        End If
        RaisePropertyChanged("Counties")
        RaisePropertyChanged("Cities")
    End Sub

    Private Sub InitializeProperties()
        If m_GeographicArea.Slots.HasValue Then
            ' Re-assigning through the Slots setter runs its validation whenever the model already
            ' holds a slot count. The page starts clean, as nothing has been edited yet.
            Slots = m_GeographicArea.Slots.Value
            PageIsDirty = False
        End If

        If IsCityEnabled AndAlso IsCountyEnabled Then
            FillCountyAndCity()
        End If

    End Sub

    ''' <summary>
    ''' Only re-raises AvailableZipcodes, whose getter applies the current filter. GetZipcodesByCity
    ''' below does the same.
    ''' </summary>
    Private Sub GetZipcodesByCounty()
        RaisePropertyChanged("AvailableZipcodes")
    End Sub
    Private Sub GetZipcodesByCity()
        RaisePropertyChanged("AvailableZipcodes")
    End Sub

    ''' <summary>
    ''' The NavigateTo argument is not read. Definitions built from the selection replace any the
    ''' model already held rather than being merged with them.
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)

        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If IsValid Then
            PageIsDirty = False

            m_GeographicArea.GeographicAreaUnitID = m_VendorGeographicAreas.GeographicAreaUnitID
            m_GeographicArea.IsActive = True
            Dim Definitions As New List(Of GeographicAreaDefinition)

            ' Unit ID 1 builds one definition per selected county, with only CountyID set. Any
            ' other unit builds one per selected zipcode, with only ZipCodeID set. Three selected
            ' counties therefore give three definitions.
            If m_VendorGeographicAreas.GeographicAreaUnitID = 1 Then
                'County
                For Each _Item In m_SelectedCounties
                    Dim _TempVendorGeographicAreasVM = CType(_Item, GeographicAreaHelperClass)
                    Dim _TempDefinition As New GeographicAreaDefinition
                    _TempDefinition.CountyID = _TempVendorGeographicAreasVM.ID

                    Definitions.Add(_TempDefinition)
                Next
                m_GeographicArea.GeographicAreaDefinitions = Definitions
            Else
                'Zipcode
                For Each _Item In m_SelectedZipcodes
                    Dim _TempVendorGeographicAreasVM = CType(_Item, GeographicAreaHelperClass)
                    Dim _TempDefinition As New GeographicAreaDefinition
                    _TempDefinition.ZipCodeID = _TempVendorGeographicAreasVM.ID

                    Definitions.Add(_TempDefinition)

                Next
                m_GeographicArea.GeographicAreaDefinitions = Definitions
            End If

            ' Keeps the object Save returns, so later reads of ID, Name and Slots go to that
            ' instance.
            m_GeographicArea = m_GeographicArea.Save()

            PostStatusMessage(StringTable.VendorGeographicAreas.InformationalMessages.SaveSuccess)
            ShowPopup = False
            RaiseEvent SaveButtonPressed()
        Else
            ' A failed check shows the error summary and keeps the page dirty, so cancelling
            ' afterwards still prompts.
            IsValidationErrorSummaryVisible = True
            PageIsDirty = True
        End If
    End Sub
    ''' <summary>
    ''' Clears errors stored under the name before re-checking. Names without a case, such as
    ''' "IsSelected", are only cleared and announced.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)

        ClearValidationErrors(propertyName)

        Select Case propertyName

            Case "Name"
                If Name Is Nothing OrElse String.IsNullOrWhiteSpace(Name) Then
                    AddValidationError(propertyName, StringTable.VendorGeographicAreas.ValidationErrorMessages.Name, MessageType.Erratum)
                ElseIf Name IsNot Nothing Then
                    ' Duplicate names are only looked for on new areas, and the comparison ignores
                    ' case through ToLower. With a stored "North", entering "north" adds
                    ' NameExists once for each matching area.
                    If m_GeographicArea.ID = 0 Then
                        Dim _TempGeographicAreas = DataServicesFactory.GetVendorDataservice.GetAllGeographicArea
                        For Each _Item In _TempGeographicAreas
                            If _Item.Name.ToLower.Equals(Name.ToLower) Then
                                AddValidationError(propertyName, StringTable.VendorGeographicAreas.ValidationErrorMessages.NameExists, MessageType.Erratum)
                            End If
                        Next

                    End If
                End If
            Case "SelectedCounties"
                If SelectedCounties.Count = 0 Then
                    AddValidationError(propertyName, StringTable.VendorGeographicAreas.ValidationErrorMessages.County, MessageType.Erratum)
                End If
            Case "SelectedZipcodes"
                If SelectedZipcodes.Count = 0 Then
                    AddValidationError(propertyName, StringTable.VendorGeographicAreas.ValidationErrorMessages.Zipcode, MessageType.Erratum)
                End If
            Case "Slots"
                If Not (Slots.HasValue) Then
                    AddValidationError(propertyName, StringTable.VendorGeographicAreas.ValidationErrorMessages.Slots, MessageType.Erratum)
                End If
        End Select

        ' Raised for the validated name so bound error display refreshes, even when no error was
        ' added.
        RaisePropertyChanged(propertyName)

    End Sub

    ''' <summary>
    ''' Validates each property not yet validated; county, zipcode and slot checks also require
    ''' their part of the form to be visible. OnSave clears all errors just before calling this.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("Name") Then
            Validate("Name")
        End If

        If Not HasBeenValidated("SelectedCounties") Then
            If IsMultiSelectCountyVisible Then
                Validate("SelectedCounties")
            End If
        End If

        If Not HasBeenValidated("SelectedZipcodes") Then
            If IsMultiSelectZipcodeVisible Then
                Validate("SelectedZipcodes")
            End If
        End If

        If Not HasBeenValidated("Slots") Then
            If IsSlotVisible Then
                Validate("Slots")
            End If
        End If

    End Sub

    ''' <summary>
    ''' A clean or read-only page closes at once without raising CancelButtonPressed. Otherwise the
    ''' Yes/No/Cancel prompt routes its answer to CancelConfirmation.
    ''' </summary>
    Private Sub OnCancel(ByVal value As Object)
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            Me.ShowMessageBox(StringTable.GeneralCancelMessage,
                                                       "Confirm Save",
                                                       MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation,
                                                       AddressOf CancelConfirmation, False)
        Else
            ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' No clears errors and the dirty flag, closes the popup and raises CancelButtonPressed; values
    ''' already written through Name and Slots stay in the model object. Yes runs the same path as
    ''' the save command, and Cancel leaves the popup open.
    ''' </summary>
    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)

        If e.Result = MessageBoxResult.No Then
            'discard changes without saving
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            Me.PageIsDirty = False

            ShowPopup = False
            RaiseEvent CancelButtonPressed()

        ElseIf e.Result = MessageBoxResult.Yes Then
            'save data
            OnSave(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Re-validates on each add or remove, but only while the zipcode multi-select is shown.
    ''' </summary>
    Public Overridable Sub OnSelectedZipCodesCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        If IsMultiSelectZipcodeVisible() Then
            Validate("SelectedZipcodes")
        End If
    End Sub
    ''' <summary>
    ''' Same rule for counties: re-validates on each change while the county multi-select is shown.
    ''' </summary>
    Public Overridable Sub OnSelectedCountiesCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        If IsMultiSelectCountyVisible() Then
            Validate("SelectedCounties")
        End If
    End Sub

#End Region

End Class
