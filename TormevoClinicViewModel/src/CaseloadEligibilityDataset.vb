' Backs a screen that builds a potential caseload eligibility data set, either from rows typed
' into ManualEntryDetails or from an uploaded CSV file shown in a paged, filterable grid. The
' parameterless constructor starts in manual mode. The constructor taking PotentialEligibleData,
' and a successful upload, switch to paged mode through InitializePagingDataGrid, where
' PagingController fetches rows from PotentialEligibleDetail. In paged mode, edits and deletions
' wait in EditedDetails and DeletedIDs until Save passes them on. In manual mode, Save validates
' the rows, converts them and saves a new data set, with the shared ValidationValues lookup filled
' by validation before conversion uses and clears it.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.ManageCaseloadEligibilityData
Imports Tormevo.Clinic.ViewModel.StringTable.CaseLoad.PotentialEligible
Imports Tormevo.Framework.Formatting
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Common
Imports System.Text
Imports System.ComponentModel

''' <summary>
''' UploadFile is simply the negation of ManualDataEntry, so the class is always in exactly one of
''' the two modes. Several members (Save, Validate, DeleteDetail, SelectedDataLevel) branch on that
''' mode.
''' </summary>
Public Class CaseloadEligibilityDataset
    Inherits ViewModelBase

    ''' <summary>
    ''' Number of detail rows requested per page from the paging controller.
    ''' </summary>
    Private Const PageSize As Integer = 30

#Region " Constructors "

    ''' <summary>
    ''' Manual entry mode. It starts with an empty editable row list and a visible file upload
    ''' option, and has no paging controller or stored data set yet.
    ''' </summary>
    Public Sub New()
        ManualEntryDetails = New ObservableCollection(Of AddedDataSetDetail)
        ManualDataEntry = True
        FileUploadVisible = True
    End Sub


    ''' <summary>
    ''' Opens an existing data set in paged mode. The header values go straight into the backing
    ''' fields, so loading them neither marks the page dirty nor runs validation.
    ''' </summary>
    Public Sub New(ByVal potentialEligibleData As PotentialEligibleData)

        PotentialEligibleObject = potentialEligibleData.PotentialEligible
        m_DataSetName = potentialEligibleData.DataSetName
        m_TrackingDate = potentialEligibleData.TrackingDate
        m_RepresentedYear = potentialEligibleData.RepresentedYear
        m_Description = potentialEligibleData.DataSetComments
        ' Single throws unless exactly one configured data level has the stored type ID, so the
        ' set's type must exist in configuration.
        m_SelectedDataLevel = DataLevels.Where(Function(x) x.ID = potentialEligibleData.PotentialEligible.PotentialEligibleTypeID).
                                    Single

        ' The paging grid is set up before the audit details, and both read
        ' PotentialEligibleObject, which must already be assigned above.
        InitializePagingDataGrid()
        FileUploadVisible = False
        InitializeAuditDetails()
    End Sub

#End Region

#Region " Private Variables "

    ''' <summary>
    ''' The data set being edited or saved. UploadDataFile replaces it with a fresh object, and
    ''' SaveNewData replaces it with the newly built one.
    ''' </summary>
    Private Property PotentialEligibleObject As PotentialEligible

    Private Property SelectedDataSetDetail As DataSetDetail

    ''' <summary>
    ''' IDs of stored rows deleted in this session. They are hidden from every page through the
    ''' filter, and only removed from storage when SaveExistingData passes them to Save.
    ''' </summary>
    Private Property DeletedIDs As New List(Of Integer)

    ''' <summary>
    ''' Holds the stored rows whose population or WIC category was edited in this session, by ID.
    ''' Save passes them on with the data set, and later page loads show them as edited.
    ''' </summary>
    Private Property EditedDetails As New Dictionary(Of Integer, PotentialEligibleDetail)

    ''' <summary>
    ''' Lookup from a county FIPS code or a five digit ZIP code to its stored ID, filled by
    ''' ValidateDetails and read by ConvertDataToModel. It is Shared, so all instances see the same
    ''' value until ConvertDataToModel sets it back to Nothing.
    ''' </summary>
    Private Shared Property ValidationValues As Dictionary(Of String, Integer)

    Private m_ManualEntryDetails As New ObservableCollection(Of AddedDataSetDetail)
#End Region

#Region " Commands "
    ''' <summary>
    ''' Created only by InitializeAuditDetails, so it stays Nothing in manual entry mode.
    ''' </summary>
    Public Property AuditDetailsVM As AuditDetails

    ''' <summary>
    ''' Each read builds a new RelayCommand. Browsing is allowed only when the page is not
    ''' read-only.
    ''' </summary>
    Public ReadOnly Property Browsecommand As ICommand
        Get
            Return New RelayCommand(AddressOf Browse, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Save is enabled only on an editable page that has unsaved changes. Both operands are
    ''' Boolean, so And gives the logical result here.
    ''' </summary>
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(Sub(o) Call Save(), Function() Not PageIsReadOnly And PageIsDirty)
        End Get
    End Property


    Public ReadOnly Property CancelCommand As ICommand
        Get
            ' Leaves the page without saving, whatever the dirty state.
            Return New RelayCommand(Sub(o) Cancel())
        End Get
    End Property


    ''' <summary>
    ''' The row to delete comes in as the command parameter and may be either a DataSetDetail or an
    ''' AddedDataSetDetail.
    ''' </summary>
    Public ReadOnly Property DeleteDataSetDetailCommand As ICommand
        Get
            Return New RelayCommand(Sub(o) DeleteDetail(o),
                                    Function() Not PageIsReadOnly)
        End Get
    End Property


    Public ReadOnly Property FilterCommand As ICommand
        Get
            ' Applies the current filter fields. Typing in them alone does not reload the grid.
            Return New RelayCommand(Sub(o) Filter())
        End Get
    End Property


    Public ReadOnly Property AddItemCommand As ICommand
        Get
            ' Opens the add popup that is used in paged mode to append rows to a stored data set.
            Return New RelayCommand(Sub(o) AddRecordsToPagedData(),
                                   Function() Not PageIsReadOnly)
        End Get
    End Property

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' The current page of stored rows, cleared and refilled by OnPageUpdated each time the paging
    ''' controller loads a page.
    ''' </summary>
    Public Property DataSetDetails As Framework.ThreadSafeObservableCollection(Of DataSetDetail)
        Get
            Return m_DataSetDetails
        End Get
        Private Set(ByVal value As Framework.ThreadSafeObservableCollection(Of DataSetDetail))
            m_DataSetDetails = value
            RaisePropertyChanged("DataSetDetails")
        End Set
    End Property
    Private m_DataSetDetails As Framework.ThreadSafeObservableCollection(Of DataSetDetail)


    ''' <summary>
    ''' Rows typed in manual mode. InitializePagingDataGrid sets it to Nothing, so code that reads
    ''' it checks for Nothing first.
    ''' </summary>
    Public Property ManualEntryDetails As ObservableCollection(Of AddedDataSetDetail)
        Get
            Return m_ManualEntryDetails
        End Get
        Private Set(ByVal value As ObservableCollection(Of AddedDataSetDetail))
            m_ManualEntryDetails = value
            RaisePropertyChanged("ManualEntryDetails")
        End Set
    End Property

    ''' <summary>
    ''' Holds the add popup while it is open. AddEligibilityData sets it back to Nothing once the
    ''' popup reports its data.
    ''' </summary>
    Public Property AddData As CaseloadEligibilityDatasetAdd
        Get
            Return m_AddData
        End Get
        Private Set(ByVal value As CaseloadEligibilityDatasetAdd)
            m_AddData = value
            RaisePropertyChanged("AddData")
        End Set
    End Property
    Private m_AddData As CaseloadEligibilityDatasetAdd

    ''' <summary>
    ''' Drives paging and filtering of the stored rows through the GetPage and GetRecordCount
    ''' callbacks.
    ''' </summary>
    Public Property PagingController As PagingFilteredDataGridController(Of Model.PotentialEligibleDetailFilter)
        Get
            Return m_PagingController
        End Get
        Private Set(ByVal value As PagingFilteredDataGridController(Of Model.PotentialEligibleDetailFilter))
            m_PagingController = value
        End Set
    End Property
    Private m_PagingController As PagingFilteredDataGridController(Of Tormevo.Model.PotentialEligibleDetailFilter)


    ''' <summary>
    ''' Set from the filtered count by GetRecordCount and lowered by one for each deleted stored
    ''' row. Validate("DataSetDetails") reads it to require at least one row.
    ''' </summary>
    Public Property TotalRecordCount As Integer
        Get
            Return m_TotalRecordCount
        End Get
        Set(ByVal value As Integer)
            m_TotalRecordCount = value
            RaisePropertyChanged("TotalRecordCount")
        End Set
    End Property
    Private m_TotalRecordCount As Integer

    ''' <summary>
    ''' Built once and shared by both row classes. The key 0 maps to an empty name, and after the
    ''' sort by key it comes first, so a blank choice heads any list bound to this dictionary. For
    ''' example, categories {2: B, 1: A} become {0: "", 1: A, 2: B}.
    ''' </summary>
    Public Shared ReadOnly Property WicCategories As Dictionary(Of Integer, String)
        Get
            If m_WicCategories Is Nothing Then
                m_WicCategories = Configuration.Current.WICCategories.ToDictionary(Of Integer, String)(Function(o) o.ID,
                                                                                                        Function(o) o.Name)
                m_WicCategories.Add(0, String.Empty)
                m_WicCategories = m_WicCategories.OrderBy(Function(o) o.Key) _
                                  .ToDictionary(Of Integer, String)(Function(o) o.Key,
                                                                    Function(o) o.Value)
            End If
            Return m_WicCategories
        End Get
    End Property
    Private Shared m_WicCategories As Dictionary(Of Integer, String)


    ''' <summary>
    ''' Stores the index without raising a change notification.
    ''' </summary>
    Public Property SelectedDataSetDetailsIndex As Integer
        Get
            Return m_SelectedDataSetDetailsIndex
        End Get
        Set(ByVal value As Integer)
            m_SelectedDataSetDetailsIndex = value
        End Set
    End Property
    Private m_SelectedDataSetDetailsIndex As Integer

    ''' <summary>
    ''' Each read builds a new list from configuration, so two reads give different list objects
    ''' with equal contents.
    ''' </summary>
    Public ReadOnly Property DataLevels As List(Of PotentialEligibleType)
        Get
            Return Configuration.Current.PotentialEligibleType.ToList
        End Get
    End Property
    Private m_DataLevels As List(Of PotentialEligibleType)


    ''' <summary>
    ''' Changing the level marks the page dirty and resets the choices that depend on it. In manual
    ''' mode the entered elements of each row are cleared, and in paged mode the filter dropdown and
    ''' filter text are reset.
    ''' </summary>
    Public Property SelectedDataLevel As PotentialEligibleType
        Get
            Return m_SelectedDataLevel
        End Get
        Set(ByVal value As PotentialEligibleType)
            m_SelectedDataLevel = value
            PageIsDirty = True
            ' DataHeader is raised too, because it is derived from the selected level's name.
            RaisePropertyChanged("SelectedDataLevel", "DataHeader")
            Validate("SelectedDataLevel")
            If ManualDataEntry = True Then
                UpdateDataEntryLevels()
            Else
                UpdateFilterSelection()
            End If
        End Set
    End Property
    Private m_SelectedDataLevel As PotentialEligibleType

    Public ReadOnly Property DataHeader As String
        Get
            ' Shows a generic column caption until a level is chosen.
            Return If(SelectedDataLevel Is Nothing, "Data Type", SelectedDataLevel.Name)
        End Get
    End Property

    ''' <summary>
    ''' Nullable so that an empty date can fail validation. The save methods read .Value only after
    ''' validation has passed.
    ''' </summary>
    Public Property TrackingDate As Date?
        Get
            Return m_TrackingDate
        End Get
        Set(ByVal value As Date?)
            m_TrackingDate = value
            RaisePropertyChanged("TrackingDate")
            Validate("TrackingDate")
            PageIsDirty = True
        End Set
    End Property
    Private m_TrackingDate As Date?


    ''' <summary>
    ''' Validate accepts values from 1900 up to the current year.
    ''' </summary>
    Public Property RepresentedYear As Integer
        Get
            Return m_RepresentedYear
        End Get
        Set(ByVal value As Integer)
            m_RepresentedYear = value
            RaisePropertyChanged("RepresentedYear")
            Validate("RepresentedYear")
            PageIsDirty = True
        End Set
    End Property
    Private m_RepresentedYear As Integer

    Public Property DataSetName As String
        Get
            Return m_DataSetName
        End Get
        Set(ByVal value As String)
            m_DataSetName = value
            RaisePropertyChanged("DataSetName")
            Validate("DataSetName")
            PageIsDirty = True
        End Set
    End Property
    Private m_DataSetName As String


    Public Property Description As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
            RaisePropertyChanged("Description")
            Validate("Description")
            PageIsDirty = True
        End Set
    End Property
    Private m_Description As String


    ''' <summary>
    ''' Path of the chosen CSV file. It is set back to Nothing when the extension is rejected or the
    ''' upload fails.
    ''' </summary>
    Public Property FilePath As String
        Get
            Return m_FilePath
        End Get
        Set(ByVal value As String)
            m_FilePath = value
            RaisePropertyChanged("FilePath")
            PageIsDirty = True
        End Set
    End Property
    Private m_FilePath As String


    ''' <summary>
    ''' Raising UploadFile as well keeps bindings in step, since UploadFile is derived from this
    ''' value.
    ''' </summary>
    Public Property ManualDataEntry As Boolean
        Get
            Return m_ManualDataEntry
        End Get
        Private Set(ByVal value As Boolean)
            m_ManualDataEntry = value
            RaisePropertyChanged("ManualDataEntry", "UploadFile")
        End Set
    End Property
    Private m_ManualDataEntry As Boolean


    Public ReadOnly Property UploadFile As Boolean
        Get
            Return Not ManualDataEntry
        End Get
    End Property


    ''' <summary>
    ''' Free text filter used by the county, ZIP, ZIP+4, ZCTA and census tract levels. CreateFilter
    ''' parses it according to the selected level.
    ''' </summary>
    Public Property FilterData As String
        Get
            Return m_FilterData
        End Get
        Set(ByVal value As String)
            m_FilterData = value
            RaisePropertyChanged("FilterData")
        End Set
    End Property
    Private m_FilterData As String

    ''' <summary>
    ''' Dropdown items for the ID based levels, or Nothing for the text based ones. Its visibility
    ''' flag is raised together with it.
    ''' </summary>
    Public Property FilterSelection As Dictionary(Of Integer, String)
        Get
            Return m_FilterSelection
        End Get
        Set(value As Dictionary(Of Integer, String))
            m_FilterSelection = value
            RaisePropertyChanged("FilterSelection", "FilterDropdownVisibile")
        End Set
    End Property
    Private m_FilterSelection As Dictionary(Of Integer, String)

    Public ReadOnly Property FilterDropdownVisibile As Boolean
        Get
            Return FilterSelection IsNot Nothing
        End Get
    End Property


    ''' <summary>
    ''' ID chosen in the filter dropdown. CreateFilter ignores Nothing, 0 and negative values.
    ''' </summary>
    Public Property FilterDataID As Integer?
        Get
            Return m_FilterDataID
        End Get
        Set(value As Integer?)
            m_FilterDataID = value
            RaisePropertyChanged("FilterDataID")
        End Set
    End Property
    Private m_FilterDataID As Integer?

    ''' <summary>
    ''' WIC category filter. A value of 0, the blank entry in WicCategories, means no category
    ''' filter.
    ''' </summary>
    Public Property FilterWicCategoryID As Integer?
        Get
            Return m_FilterWicCategoryID
        End Get
        Set(value As Integer?)
            m_FilterWicCategoryID = value
            RaisePropertyChanged("FilterWicCategoryID")
        End Set
    End Property
    Private m_FilterWicCategoryID As Integer?

    ''' <summary>
    ''' The parameterless constructor turns the upload option on, and the data set constructor turns
    ''' it off.
    ''' </summary>
    Public Property FileUploadVisible As Boolean
        Get
            Return m_FileUploadVisible
        End Get
        Set(value As Boolean)
            m_FileUploadVisible = value
            RaisePropertyChanged("FileUploadVisible")
        End Set
    End Property
    Private m_FileUploadVisible As Boolean

    'DataLevel variables
    Public Property IsDataLevelText As Boolean
        Get
            Return m_IsDataLevelText
        End Get
        Private Set(ByVal value As Boolean)
            m_IsDataLevelText = value
            RaisePropertyChanged("IsDataLevelText")
        End Set
    End Property
    Private m_IsDataLevelText As Boolean

    ''' <summary>
    ''' Like the other IsDataLevel flags, this one is set only by UpdateDataEntryLevels, which
    ''' clears all four and then sets at most one.
    ''' </summary>
    Public Property IsDataLevelState As Boolean
        Get
            Return m_IsDataLevelState
        End Get
        Private Set(ByVal value As Boolean)
            m_IsDataLevelState = value
            RaisePropertyChanged("IsDataLevelState")
        End Set
    End Property
    Private m_IsDataLevelState As Boolean

    Public Property IsDataLevelLocalAgency As Boolean
        Get
            Return m_IsDataLevelLocalAgency
        End Get
        Private Set(ByVal value As Boolean)
            m_IsDataLevelLocalAgency = value
            RaisePropertyChanged("IsDataLevelLocalAgency")
        End Set
    End Property
    Private m_IsDataLevelLocalAgency As Boolean

    Public Property IsDataLevelClinic As Boolean
        Get
            Return m_IsDataLevelClinic
        End Get
        Private Set(ByVal value As Boolean)
            m_IsDataLevelClinic = value
            RaisePropertyChanged("IsDataLevelClinic")
        End Set
    End Property
    Private m_IsDataLevelClinic As Boolean

    ''' <summary>
    ''' Loaded on first use and kept for the life of the process, so agencies added later do not
    ''' appear until restart. UpdateFilterSelection may add a blank 0 entry to this same shared
    ''' dictionary.
    ''' </summary>
    Public Shared ReadOnly Property LocalAgencyNames As Dictionary(Of Integer, String)
        Get
            If m_LocalAgencyNames Is Nothing Then
                m_LocalAgencyNames = LocalAgency.GetAllLocalAgencies.ToDictionary(Of Integer, String)(Function(o) o.ID, Function(o) o.DisplayName)
            End If
            Return m_LocalAgencyNames
        End Get
    End Property
    Private Shared m_LocalAgencyNames As Dictionary(Of Integer, String)

    ''' <summary>
    ''' Cached the same way as LocalAgencyNames. The dropdown and the display conversion both read
    ''' this single shared instance.
    ''' </summary>
    Public Shared ReadOnly Property ClinicNames As Dictionary(Of Integer, String)
        Get
            If m_ClinicNames Is Nothing Then
                m_ClinicNames = Model.Clinic.GetAllClinics(False).ToDictionary(Of Integer, String)(Function(o) o.ID, Function(o) o.DisplayName)
            End If
            Return m_ClinicNames
        End Get
    End Property
    Private Shared m_ClinicNames As Dictionary(Of Integer, String)

    Public Shared ReadOnly Property StateNames As Dictionary(Of Integer, String)
        Get
            If m_StateNames Is Nothing Then
                m_StateNames = Configuration.Current.AddressStates.ToDictionary(Of Integer, String)(Function(o) o.ID, Function(o) o.Name)
            End If
            Return m_StateNames
        End Get
    End Property
    Private Shared m_StateNames As Dictionary(Of Integer, String)

    ''' <summary>
    ''' Maps county ID to county name for display only. FIPS codes are resolved separately through
    ''' County.GetIDsByFipsCodes.
    ''' </summary>
    Public Shared ReadOnly Property CountyNames As Dictionary(Of Integer, String)
        Get
            If m_CountyNames Is Nothing Then
                m_CountyNames = County.AllCounties.ToDictionary(Of Integer, String)(Function(o) o.ID, Function(o) o.CountyName)
            End If
            Return m_CountyNames
        End Get
    End Property
    Private Shared m_CountyNames As Dictionary(Of Integer, String)

#End Region

#Region " Initializers "

    ' provides accesses to audit controls in the XAML
    Private Sub InitializeAuditDetails()
        ' Needs PotentialEligibleObject to be set, so it runs only on the data set constructor
        ' path.
        AuditDetailsVM = New AuditDetails()
        AuditDetailsVM.CreatedDate = PotentialEligibleObject.CreatedDate
        AuditDetailsVM.CreatedByUser = PotentialEligibleObject.CreatedBy
        AuditDetailsVM.LastModifiedDate = PotentialEligibleObject.LastModifiedDate
        AuditDetailsVM.LastModifiedByUser = PotentialEligibleObject.LastModifiedBy
    End Sub

    ''' <summary>
    ''' Switches the page to paged mode. The manual rows are dropped, the controller is wired to
    ''' this class's query callbacks, and the first page is loaded with the default filter.
    ''' </summary>
    Private Sub InitializePagingDataGrid()
        ' Initialize the observable collection
        DataSetDetails = New Framework.ThreadSafeObservableCollection(Of DataSetDetail)()

        ' Ensure there are no current added records
        ManualEntryDetails = Nothing

        ' Initialize the paging controller, assigning it the method(s) it will use to query
        ' for records both by page and for total filtered count for doing the paging
        PagingController = New PagingFilteredDataGridController(Of PotentialEligibleDetailFilter)(
            AddressOf GetPage, AddressOf GetRecordCount
        )
        ' The handler is attached before UpdatePage below, so the first page reaches
        ' OnPageUpdated.
        AddHandler PagingController.PageUpdated, AddressOf OnPageUpdated


        ' Set the page size and filter to default
        PagingController.PageSize = PageSize
        ' The filter needs PotentialEligibleObject already assigned, so that only this data set's
        ' rows are returned.
        PagingController.Filter = CreateFilter()

        ' Load the initial page
        PagingController.UpdatePage()

        ' Initialize the filtering
        UpdateFilterSelection()

        ' Set last. While UpdateFilterSelection runs the mode may still be manual, but that method
        ' does not depend on the mode.
        ManualDataEntry = False
    End Sub

#End Region

#Region " Paging Methods "

    ''' <summary>
    ''' Gets a page of data.
    ''' </summary>
    Private Function GetPage(startRecord As Integer, recordCount As Integer, sortFields As List(Of Model.SortDescription), filter As PotentialEligibleDetailFilter) As IEnumerable
        ' Paging callback that passes the controller's window, sort and filter through to the
        ' model query unchanged.
        Return PotentialEligibleDetail.GetPage(startRecord, recordCount, sortFields, filter)
    End Function


    ''' <summary>
    ''' Gets the record count.
    ''' </summary>
    Private Function GetRecordCount(filter As PotentialEligibleDetailFilter) As Integer
        ' Besides returning the count, this updates TotalRecordCount, which the save validation
        ' and the UI rely on.
        TotalRecordCount = PotentialEligibleDetail.GetRecordCount(filter)

        Return TotalRecordCount
    End Function


    ''' <summary>
    ''' Creates a filter based on the current state of the page.
    ''' </summary>
    Private Function CreateFilter() As PotentialEligibleDetailFilter
        ' Builds a fresh filter from the current page state. Fields left unset put no constraint
        ' on the query.
        Dim filter As New PotentialEligibleDetailFilter()

        ' Filter PotentialEligibleID
        If PotentialEligibleObject IsNot Nothing Then
            filter.PotentialEligibleID = PotentialEligibleObject.ID
        End If

        ' Filter WIC category selection
        If FilterWicCategoryID IsNot Nothing AndAlso FilterWicCategoryID.Value <> 0 Then
            filter.WicCategoryID = FilterWicCategoryID.Value
        End If

        ' Exclude the current set of deleted IDs because those need to act as though they have been deleted
        ' already without actually dirtying the database. This enables the discarding of changes without the
        ' need to undelete database records.
        If DeletedIDs.Count > 0 Then
            ' The filter keeps a reference to the DeletedIDs list itself, so later additions to
            ' the list also reach this filter.
            filter.ExcludedIDs = DeletedIDs
        End If

        Dim Value As Integer
        ' Which filter field is used depends on the data level ID, as the case comments show. The
        ' first three levels use the dropdown ID, and the rest use the free text.
        If SelectedDataLevel IsNot Nothing AndAlso SelectedDataLevel.ID > 0 Then
            Select Case SelectedDataLevel.ID
                Case 1  'Local Agency
                    If FilterDataID IsNot Nothing AndAlso FilterDataID.Value > 0 Then filter.LocalAgencyID = FilterDataID.Value
                Case 2  'Clinic
                    If FilterDataID IsNot Nothing AndAlso FilterDataID.Value > 0 Then filter.ClinicID = FilterDataID.Value
                Case 3  'State
                    If FilterDataID IsNot Nothing AndAlso FilterDataID.Value > 0 Then filter.StateID = FilterDataID.Value
                Case 4  'County
                    If Not String.IsNullOrWhiteSpace(FilterData) Then filter.CountyFipsCode = FilterData
                Case 5  'Zip Code
                    ' Only numeric text is used. For example "12345" filters by ZIP code, while
                    ' "12a45" is ignored and leaves the ZIP unfiltered.
                    If Not String.IsNullOrWhiteSpace(FilterData) AndAlso Integer.TryParse(FilterData, Value) Then filter.ZipCode = FilterData
                Case 6  'Zip Code + 4
                    If Not String.IsNullOrWhiteSpace(FilterData) Then
                        ' Hyphens are removed before parsing. For example "12345-6789" becomes
                        ' "123456789", which parses and is used as the ZIP filter.
                        Dim shortZip As String = FilterData.Replace("-", String.Empty)
                        If Integer.TryParse(shortZip, Value) Then filter.ZipCode = shortZip
                    End If
                Case 7  'ZTCA
                    If Not String.IsNullOrWhiteSpace(FilterData) Then filter.ZCTA = FilterData
                Case 8  'Census Tract
                    Dim censusTract As Decimal
                    ' The text must parse as a decimal. For example "1234.56" filters by that
                    ' tract, while text that does not parse adds no filter.
                    If Not String.IsNullOrWhiteSpace(FilterData) AndAlso Decimal.TryParse(FilterData, censusTract) Then filter.CensusTract = censusTract
            End Select
        End If

        Return filter
    End Function


    ''' <summary>
    ''' Called by the paging datagrid when there is a new page.
    ''' </summary>
    ''' <param name="page">The page of data returned by the query.</param>
    Private Sub OnPageUpdated(page As IEnumerable)

        ' Clear the collection first
        DataSetDetails.Clear()

        ' Get the page of data and add it to the bindable collection
        If page IsNot Nothing Then

            ' Assigning through the property marks the page dirty and resets the filter fields. It
            ' normally has no effect, because the data set constructor already fills the backing
            ' field.
            If IsNothing(SelectedDataLevel) Then SelectedDataLevel = DataLevels.Where(Function(_DL) _DL.ID = PotentialEligibleObject.PotentialEligibleTypeID).
                                                                                FirstOrDefault

            For Each data As PotentialEligibleDetail In page
                ' A row edited earlier in the session is shown from its edited copy rather than
                ' the stored values, so paging away and back keeps the edits.
                If EditedDetails.ContainsKey(data.ID) Then data = EditedDetails(data.ID)
                ' The selected level decides which stored column is turned into the displayed
                ' DataElement text.
                Dim detail As New DataSetDetail(data, SelectedDataLevel.ID)
                ' The handler is attached after the constructor has filled in the row, so loading
                ' a page never marks the page dirty. Only later edits do, and they are copied to
                ' the stored row, which Save passes on.
                AddHandler detail.PropertyChanged, Sub()
                                                       ' Writes the grid values back to the stored row
                                                       ' object. A null WIC category becomes 0.
                                                       data.Count = detail.UnitPopulation
                                                       data.WICCategoryID = detail.WicCategoryID.GetValueOrDefault
                                                       EditedDetails(data.ID) = data
                                                       PageIsDirty = True
                                                   End Sub
                DataSetDetails.Add(detail)
            Next
            ' Raised explicitly as well, for bindings that watch the property and not the
            ' collection changes.
            RaisePropertyChanged("DataSetDetails")
        End If
    End Sub


#End Region

#Region " Method "

    Private Sub Filter()
        ' A new filter object is built, so that the current text, dropdown, category and deleted
        ' IDs are all picked up together.
        PagingController.Filter = CreateFilter()
        PagingController.UpdatePage()
    End Sub

    ''' <summary>
    ''' Does nothing until a data level is selected, because the popup needs the level ID to know
    ''' what kind of element to ask for.
    ''' </summary>
    Private Sub AddRecordsToPagedData()
        If SelectedDataLevel IsNot Nothing Then

            AddData = New CaseloadEligibilityDatasetAdd(SelectedDataLevel.ID) With {.ShowPopup = True}
            ' AddEligibilityData runs when the popup reports saved rows, and it also closes the
            ' popup.
            AddHandler AddData.DataSaved, AddressOf AddEligibilityData
        End If
    End Sub

    ''' <summary>
    ''' A manual row with no element ID, no category and no element text is removed at once without
    ''' asking. Every other row first asks for confirmation.
    ''' </summary>
    Private Sub DeleteDetail(ByVal detail As Object)

        If TypeOf detail Is AddedDataSetDetail Then
            With CType(detail, AddedDataSetDetail)
                If Not .DataElementID.HasValue And Not .WicCategoryID.HasValue And String.IsNullOrWhiteSpace(.DataElement) Then
                    ManualEntryDetails.Remove(detail)
                    Exit Sub
                End If
            End With
        End If

        ' The row goes along as the passed parameter and comes back in the confirmation callback.
        ShowMessageBox(PromptMessages.DeleteConfirmation, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, detail,
                        AddressOf OnDeleteConfirmation, False, False)

    End Sub

    ''' <summary>
    ''' Acts only when the user confirms and a row came back. Stored rows are hidden and queued for
    ''' deletion, while manual rows are simply removed from the list.
    ''' </summary>
    Private Sub OnDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes And e.PassedParameter IsNot Nothing Then
            If UploadFile And TypeOf e.PassedParameter Is DataSetDetail Then
                Dim detail As DataSetDetail = CType(e.PassedParameter, DataSetDetail)
                ' Rows with an ID of 0 or less have no stored record, so they are removed from
                ' view but not queued for deletion.
                If detail.ID > 0 Then
                    DeletedIDs.Add(detail.ID)
                    PageIsDirty = True
                End If
                DataSetDetails.Remove(detail)
                ' The count is lowered by hand instead of requerying, so the total stays in step
                ' with the hidden row.
                TotalRecordCount -= 1
                ' Updates the live filter, so that paging after the delete still leaves out the
                ' deleted rows.
                PagingController.Filter.ExcludedIDs = DeletedIDs
            Else
                If TypeOf e.PassedParameter Is AddedDataSetDetail Then
                    ManualEntryDetails.Remove(CType(e.PassedParameter, AddedDataSetDetail))
                End If
            End If
        End If
    End Sub


    Private Sub Browse(ByVal e As Object)
        ' With no manual rows to lose, the file picker opens straight away. Otherwise the user
        ' must first agree to discard the entered rows.
        If ManualEntryDetails Is Nothing OrElse ManualEntryDetails.Count = 0 Then
            SelectDataFile()
            Return
        End If
        ShowMessageBox("Data entered will be lost." & vbCrLf & "Are you sure you want to upload a data file?",
                       "Confirm Upload",
                       MessageBoxButton.YesNo,
                       MessageBoxImage.Question,
                       Sub(args)
                           If args.Result = MessageBoxResult.Yes Then
                               SelectDataFile()
                           End If
                       End Sub,
                       False)
    End Sub

    ''' <summary>
    ''' The validation summary is hidden before the dialog opens, so errors from earlier manual
    ''' entry do not stay visible during the upload.
    ''' </summary>
    Private Sub SelectDataFile()
        IsValidationErrorSummaryVisible = False
        Dim OpenFileDialog As New Forms.OpenFileDialog
        OpenFileDialog.Filter = "Comma Separated Value Document|*.csv"
        OpenFileDialog.ShowDialog()

        FilePath = OpenFileDialog.FileName
        If FilePath Is String.Empty Then Exit Sub

        'Validating file extension
        If Not IO.Path.GetExtension(FilePath).ToLower.Equals(".csv") Then
            ShowMessageBox(StringTable.CaseLoad.PotentialEligible.InformationalMessages.InValidFileFormat, "Upload Validation", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
            FilePath = Nothing
            Exit Sub
        End If

        UploadDataFile()
    End Sub

    ''' <summary>
    ''' Work that must happen on the calling thread is done here before the upload starts: errors
    ''' are cleared, a new data set object is created and the loading indicator is shown.
    ''' </summary>
    Private Sub UploadDataFile()
        Dim tokenObject As New Object

        ClearAllValidationErrors()
        PotentialEligibleObject = New PotentialEligible
        IsPageLoading = True

        ' The token object is passed to the background action, which does not use it.
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedUpload, tokenObject))
    End Sub

    ''' <summary>
    ''' Runs off the UI thread. On success, the header properties are set through their setters,
    ''' which validate them and mark the page dirty, and the grid is rebuilt on the UI dispatcher.
    ''' </summary>
    Private Sub OnThreadedUpload(Obj As Object)
        Dim errorMessage As String = Nothing
        ' The upload parses and stores the file. Any error text is put in front of the status
        ' message in both outcomes.
        Dim result As Boolean = PotentialEligibleObject.ProcessPotentialEligibleData(FilePath, errorMessage)

        IsPageLoading = False

        If result = False Then
            PostStatusMessage(errorMessage & "Potential Eligibility Data Upload Failed.")
            FilePath = Nothing
        Else
            PostStatusMessage(errorMessage & "Potential Eligibility Data Uploaded Successfully.")
            DataSetName = PotentialEligibleObject.Name
            TrackingDate = PotentialEligibleObject.TrackingDate
            RepresentedYear = PotentialEligibleObject.RepresentedYear
            Description = PotentialEligibleObject.Description
            ' Building the grid touches bound collections, so it is invoked on the UI dispatcher
            ' instead of this worker thread.
            Shell.UIDispatcher.Invoke(Sub() InitializePagingDataGrid())
        End If
    End Sub

    Private Sub Cancel()
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub Save()
        ' The mode decides the path: paged mode updates the stored data set, and manual mode
        ' creates a new one.
        If UploadFile Then SaveExistingData() Else SaveNewData()
    End Sub

    ''' <summary>
    ''' Validates the header and checks that at least one row remains, then saves the header
    ''' together with the pending row changes and goes back.
    ''' </summary>
    Private Sub SaveExistingData()
        PreSaveValidation()
        If IsValid Then
            IsValidationErrorSummaryVisible = False
            PotentialEligibleObject.Name = DataSetName
            ' Safe to read .Value here, because PreSaveValidation has already rejected a missing
            ' date.
            PotentialEligibleObject.TrackingDate = TrackingDate.Value
            PotentialEligibleObject.RepresentedYear = RepresentedYear
            PotentialEligibleObject.Description = Description
            ' In this mode the rows were already stored by the upload or by AddEligibilityData, so
            ' only the pending detail changes are passed on: the edited rows and DeletedIDs.
            PotentialEligibleObject.PotentialEligibleDetail = EditedDetails.Values.ToList
            ' Passing DeletedIDs lets the save remove the rows that were hidden during the
            ' session.
            PotentialEligibleObject.Save(DeletedIDs)
            PageIsDirty = False
            PostStatusMessage("Potential caseload eligibility data saved successfully.")
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
            Return
        End If
        ' Reached only when validation failed, so the save is skipped and the error summary is
        ' shown.
        IsValidationErrorSummaryVisible = True


    End Sub

    ''' <summary>
    ''' Runs two validation passes: first the header and a non-empty row list, then the row
    ''' contents. The rows are converted and saved only after both pass.
    ''' </summary>
    Private Sub SaveNewData()
        PreSaveValidation()
        If IsValid Then
            IsValidationErrorSummaryVisible = False
            ' This also fills the shared ValidationValues lookup, which ConvertDataToModel reads
            ' below.
            ValidateDetails()

            If IsValid Then
                Dim potentialEligible As New PotentialEligible

                potentialEligible.Name = DataSetName
                potentialEligible.PotentialEligibleTypeID = SelectedDataLevel.ID
                potentialEligible.TrackingDate = TrackingDate.Value
                potentialEligible.RepresentedYear = RepresentedYear
                potentialEligible.Description = Description
                ' A new data set made by manual entry takes the current time as its upload date.
                potentialEligible.UploadDate = Model.TormevoDateTime.Now
                potentialEligible.PotentialEligibleDetail = ConvertDataToModel(ManualEntryDetails)
                PotentialEligibleObject = potentialEligible

                ' Nothing is passed because a new data set has no stored rows to delete.
                PotentialEligibleObject.Save(Nothing)
                PageIsDirty = False
                PostStatusMessage("Potential caseload eligibility data saved successfully.")
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
            End If
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Clears and rechecks the errors of one named field. Names not listed below only have their
    ''' errors cleared.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)
        Select Case propertyName
            Case Is = "DataSetName"
                If String.IsNullOrWhiteSpace(DataSetName) Then AddValidationError(propertyName, ValidationErrorMessages.DataSetName, MessageType.Erratum)
            Case Is = "SelectedDataLevel"
                If SelectedDataLevel Is Nothing OrElse SelectedDataLevel.ID = 0 Then AddValidationError(propertyName, ValidationErrorMessages.SelectedDataLevel, MessageType.Erratum)
            Case Is = "Description"
                If String.IsNullOrWhiteSpace(Description) Then AddValidationError(propertyName, ValidationErrorMessages.Description, MessageType.Erratum)
            Case Is = "TrackingDate"
                If Not TrackingDate.HasValue Then AddValidationError(propertyName, ValidationErrorMessages.TrackingDate, MessageType.Erratum)
            Case Is = "RepresentedYear"
                ' A year below 1900 and a year after the current year get different messages. For
                ' example 1899 is too early, and next year counts as a future year.
                If RepresentedYear < 1900 Then
                    AddValidationError(propertyName, ValidationErrorMessages.ValidRepresentedYear, MessageType.Erratum)
                ElseIf RepresentedYear > TormevoDate.Year Then
                    AddValidationError(propertyName, ValidationErrorMessages.FutureRepresentedYear, MessageType.Erratum)
                End If
            Case Is = "ManualEntryDetails"
                If ManualEntryDetails Is Nothing OrElse ManualEntryDetails.Count = 0 Then AddValidationError(propertyName, ValidationErrorMessages.ManualEntryDetail, MessageType.Erratum)
            Case Is = "DataSetDetails"
                ' Paged mode counts stored rows through TotalRecordCount and not through the rows
                ' on the current page.
                If TotalRecordCount = 0 Then AddValidationError(propertyName, ValidationErrorMessages.ManualEntryDetail, MessageType.Erratum)
        End Select
    End Sub

    ''' <summary>
    ''' Rechecks every header field from scratch, then checks rows according to the mode, so that
    ''' IsValid reflects the whole page.
    ''' </summary>
    Private Sub PreSaveValidation()
        ClearAllValidationErrors()
        Validate("DataSetName")
        Validate("SelectedDataLevel")
        Validate("Description")
        Validate("TrackingDate")
        Validate("RepresentedYear")
        If ManualDataEntry Then
            Validate("ManualEntryDetails")
        Else
            Validate("DataSetDetails")
        End If
    End Sub

    ''' <summary>
    ''' Shows any row problems as one error entry made of all the collected messages, one per line.
    ''' </summary>
    Private Sub ValidateDetails()
        ClearValidationErrors("PotentialEligibleDetails")

        Dim errorString As String = ValidateDetails(ManualEntryDetails, SelectedDataLevel.ID)
        If Not String.IsNullOrEmpty(errorString) Then
            AddValidationError("PotentialEligibleDetails", errorString.ToString, MessageType.Erratum)
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Returns every row problem found for the given level as a single text, or an empty string
    ''' when all rows pass. For county and ZIP levels it also leaves the looked-up IDs in
    ''' ValidationValues.
    ''' </summary>
    Friend Shared Function ValidateDetails(ByVal details As IEnumerable(Of IEligibilityDataSetDetail), ByVal dataLevel As PotentialEligibleTypeEnum) As String
        Dim errorMessages As New StringBuilder

        ' Every level requires a population above zero, so a row with 0 or a negative count fails.
        If details.Any(Function(o) o.UnitPopulation <= 0) Then errorMessages.AppendLine(ValidationErrorMessages.PopulationCountRequired)

        Select Case dataLevel
            Case PotentialEligibleTypeEnum.State
                ' The ID based levels only check that an element was picked. They do not look up
                ' the ID.
                If details.Any(Function(o) o.DataElementID Is Nothing) Then errorMessages.AppendLine(ValidationErrorMessages.StateRequired)

            Case PotentialEligibleTypeEnum.LocalAgency
                If details.Any(Function(o) o.DataElementID Is Nothing) Then errorMessages.AppendLine(ValidationErrorMessages.LocalAgencyRequired)

            Case PotentialEligibleTypeEnum.Clinic
                If details.Any(Function(o) o.DataElementID Is Nothing) Then errorMessages.AppendLine(ValidationErrorMessages.ClinicRequired)

            Case PotentialEligibleTypeEnum.County
                ' Looks up each distinct non-blank FIPS code once. Codes that are not returned
                ' count as invalid below.
                ValidationValues = County.GetIDsByFipsCodes(details.Where(Function(o) Not String.IsNullOrWhiteSpace(o.DataElement)).
                                                                    Select(Function(o) o.DataElement).
                                                                    Distinct.
                                                                    ToList())
                If details.Any(Function(o) String.IsNullOrWhiteSpace(o.DataElement)) Then errorMessages.AppendLine(ValidationErrorMessages.FIPSRequired)

                For Each Detail In details
                    ' The message starts with the rejected code itself, so the user can see which
                    ' entry failed.
                    If Detail.DataElement IsNot Nothing AndAlso Not _ValidationValues.ContainsKey(Detail.DataElement) Then errorMessages.Append(Detail.DataElement).AppendLine(ValidationErrorMessages.FIPSNotValid)
                Next

            Case PotentialEligibleTypeEnum.ZipCode
                ValidationValues = ZipCode.GetIDsByZipCode(details.Where(Function(o) Not String.IsNullOrWhiteSpace(o.DataElement)).
                                                                    Select(Function(o) o.DataElement).
                                                                    Distinct.
                                                                    ToList())

                If details.Any(Function(o) String.IsNullOrWhiteSpace(o.DataElement)) Then errorMessages.AppendLine(ValidationErrorMessages.ZIPCodeRequired)
                For Each Detail In details
                    If Detail.DataElement IsNot Nothing AndAlso Not _ValidationValues.ContainsKey(Detail.DataElement) Then errorMessages.Append(Detail.DataElement).AppendLine(ValidationErrorMessages.ZIPCodeNotValid)
                Next

            Case PotentialEligibleTypeEnum.ZipPlusFour
                If details.Any(Function(o) String.IsNullOrWhiteSpace(o.DataElement)) Then errorMessages.AppendLine(ValidationErrorMessages.ZIP4Required)

                ' Only the first five characters of each entry, the ZIP part, are looked up.
                ' Entries shorter than five characters are left out, and so they fail the check
                ' below.
                ValidationValues = ZipCode.GetIDsByZipCode(details.Where(Function(o) Not String.IsNullOrWhiteSpace(o.DataElement) AndAlso o.DataElement.Length >= 5).
                                                           Select(Function(o) o.DataElement.Substring(0, 5)).
                                                           Distinct.
                                                           ToList())

                For Each Detail In details
                    If Detail.DataElement IsNot Nothing Then
                        Dim shortZip As String = Detail.DataElement.Replace("-", String.Empty)
                        Dim intValue As Integer
                        ' After the hyphen is removed, an entry must be exactly nine digits whose
                        ' first five are a known ZIP code. For example "12345-6789" becomes
                        ' "123456789" and passes if 12345 is known, while "12345-67" gives seven
                        ' digits and fails.
                        If (shortZip.Length <> 9 OrElse Not Integer.TryParse(shortZip, intValue) OrElse Not ValidationValues.ContainsKey(shortZip.Substring(0, 5))) Then errorMessages.Append(shortZip).AppendLine(ValidationErrorMessages.ZIP4NotValid)
                    End If
                Next


            Case PotentialEligibleTypeEnum.ZipCodeTabulationArea
                ' ZCTA values are only required to be present. Their contents are not checked.
                If details.Any(Function(o) String.IsNullOrWhiteSpace(o.DataElement)) Then errorMessages.AppendLine(ValidationErrorMessages.ZCTARequired)

            Case PotentialEligibleTypeEnum.CensusTract
                If details.Any(Function(o) String.IsNullOrWhiteSpace(o.DataElement)) Then errorMessages.AppendLine(ValidationErrorMessages.CensusTractRequired)
                Dim tractNumber As Decimal
                For Each Detail In details
                    ' A tract must parse as a decimal. A blank value is reported both here and by
                    ' the required check above.
                    If String.IsNullOrWhiteSpace(Detail.DataElement) OrElse Not Decimal.TryParse(Detail.DataElement, tractNumber) Then
                        errorMessages.Append(Detail.DataElement).AppendLine(ValidationErrorMessages.CensusTractNotValid)
                    ElseIf tractNumber >= 100000D Or Decimal.Multiply(tractNumber, 100) <> Math.Floor(Decimal.Multiply(tractNumber, 100)) Then
                        errorMessages.Append(Detail.DataElement).AppendLine(ValidationErrorMessages.CensusTractNotValid)
                    End If
                Next
        End Select
        Return errorMessages.ToString
    End Function

    ''' <summary>
    ''' Turns manual or added rows into model rows for the selected level, and skips any row with no
    ''' element or with a population of 0 or less. Lookups reuse ValidationValues when validation
    ''' already filled it, and the lookup is cleared at the end.
    ''' </summary>
    Private Function ConvertDataToModel(ByVal data As IEnumerable(Of IEligibilityDataSetDetail)) As List(Of PotentialEligibleDetail)
        Dim returnList As New List(Of PotentialEligibleDetail)(data.Count)

        For Each d As IEligibilityDataSetDetail In data
            If (d.DataElementID IsNot Nothing Or Not String.IsNullOrWhiteSpace(d.DataElement)) And d.UnitPopulation > 0 Then
                Dim Detail As New PotentialEligibleDetail With {.Count = d.UnitPopulation, .WICCategoryID = d.WicCategoryID,
                                                                      .PotentialEligibleID = If(PotentialEligibleObject IsNot Nothing, PotentialEligibleObject.ID, 0)}
                Select Case SelectedDataLevel.ID
                    Case PotentialEligibleTypeEnum.State
                        Detail.StateID = d.DataElementID
                    Case PotentialEligibleTypeEnum.LocalAgency
                        Detail.LocalAgencyID = d.DataElementID
                    Case PotentialEligibleTypeEnum.Clinic
                        Detail.ClinicID = d.DataElementID
                    Case PotentialEligibleTypeEnum.County
                        If ValidationValues Is Nothing Then
                            ValidationValues = County.GetIDsByFipsCodes(data.Where(Function(o) Not String.IsNullOrWhiteSpace(o.DataElement)).
                                                                                Select(Function(o) o.DataElement).
                                                                                Distinct.
                                                                                ToList())
                        End If
                        ' Dictionary indexing throws when the code is missing, so the rows must
                        ' contain only codes that the lookup returned.
                        Detail.CountyID = ValidationValues(d.DataElement)
                    Case PotentialEligibleTypeEnum.ZipCode
                        If ValidationValues Is Nothing Then
                            ValidationValues = ZipCode.GetIDsByZipCode(data.Where(Function(o) Not String.IsNullOrWhiteSpace(o.DataElement)).
                                                                                Select(Function(o) o.DataElement).
                                                                                Distinct.
                                                                                ToList())
                        End If
                        Detail.ZipCodeID = ValidationValues(d.DataElement)
                    Case PotentialEligibleTypeEnum.ZipPlusFour
                        ' The hyphen is removed, so the stored ZIP+4 value is the nine digit form,
                        ' and its first five characters pick the ZIP ID.
                        Dim shortZip As String = d.DataElement.Replace("-", String.Empty)
                        If ValidationValues Is Nothing Then
                            ValidationValues = ZipCode.GetIDsByZipCode(data.Where(Function(o) Not String.IsNullOrWhiteSpace(o.DataElement) AndAlso o.DataElement.Length >= 5).
                                                                                Select(Function(o) o.DataElement.Substring(0, 5)).
                                                                                Distinct.
                                                                                ToList())
                        End If
                        Detail.ZipCodeID = ValidationValues(shortZip.Substring(0, 5))
                        Detail.ZipCodePlus4 = shortZip
                    Case PotentialEligibleTypeEnum.ZipCodeTabulationArea
                        Detail.ZCTA = d.DataElement
                    Case PotentialEligibleTypeEnum.CensusTract
                        ' Parse throws on text that is not a number, which ValidateDetails screens
                        ' out on the manual entry path.
                        Detail.CensusTract = Decimal.Parse(d.DataElement)
                End Select
                returnList.Add(Detail)
            End If
        Next
        ' Cleared so that the next conversion does not reuse codes looked up for these rows.
        ValidationValues = Nothing
        Return returnList
    End Function

    ''' <summary>
    ''' Receives the rows from the add popup and closes it. The rows are stored at once and the grid
    ''' reloads, so they show up in the paged data.
    ''' </summary>
    Private Sub AddEligibilityData(ByVal data As IEnumerable(Of AddedDataSetDetail))
        AddData = Nothing

        If data IsNot Nothing AndAlso data.Any Then
            ' The shared lookup may still hold keys from another data set, so it is rebuilt here.
            ValidationValues = Nothing
            Dim details As List(Of PotentialEligibleDetail) = ConvertDataToModel(data)

            ' Written immediately, not kept pending like edits and deletions, so cancelling the
            ' page later does not remove them.
            PotentialEligibleDetail.SaveDetails(details)
            PagingController.UpdatePage()
            PageIsDirty = True
        End If
    End Sub

    ''' <summary>
    ''' Clears every element input flag, then shows the dropdown for the selected ID based level or
    ''' the text input for the rest. The level change also wipes the elements already entered.
    ''' </summary>
    Private Sub UpdateDataEntryLevels()
        IsDataLevelState = False
        IsDataLevelLocalAgency = False
        IsDataLevelClinic = False
        IsDataLevelText = False

        ' With no level, or in paged mode where the manual list is Nothing, it falls back to text
        ' input.
        If SelectedDataLevel IsNot Nothing And ManualEntryDetails IsNot Nothing Then
            Select Case SelectedDataLevel.ID
                Case PotentialEligibleTypeEnum.State
                    ResetAddedData(StateNames)
                    IsDataLevelState = True
                Case PotentialEligibleTypeEnum.LocalAgency
                    ResetAddedData(LocalAgencyNames)
                    IsDataLevelLocalAgency = True
                Case PotentialEligibleTypeEnum.Clinic
                    ResetAddedData(ClinicNames)
                    IsDataLevelClinic = True
                Case Else
                    ResetAddedData()
                    IsDataLevelText = True
            End Select
        Else
            ResetAddedData()
            IsDataLevelText = True
        End If
    End Sub

    ''' <summary>
    ''' Clears the current filter values, then points the dropdown at the name list of an ID based
    ''' level. Text based levels have no dropdown.
    ''' </summary>
    Private Sub UpdateFilterSelection()
        FilterDataID = Nothing
        FilterData = Nothing
        If SelectedDataLevel IsNot Nothing AndAlso SelectedDataLevel.ID > 0 Then
            Select Case SelectedDataLevel.ID
                Case 1  'Local Agency
                    FilterSelection = LocalAgencyNames
                Case 2  'Clinic
                    FilterSelection = ClinicNames
                Case 3  'State
                    FilterSelection = StateNames
                Case Else   'County, ZIP code, CTZA, Census Tract
                    FilterSelection = Nothing
            End Select
        End If
        ' The blank 0 entry is added to the shared cached dictionary itself, so it stays for later
        ' instances. The ContainsKey check keeps it from being added twice.
        If FilterSelection IsNot Nothing AndAlso Not FilterSelection.ContainsKey(0) Then FilterSelection.Add(0, String.Empty)
    End Sub

    Private Sub ResetAddedData(Optional ByVal dropDownValues As Dictionary(Of Integer, String) = Nothing)

        ' Only the element is cleared. Population and WIC category are kept when the data level
        ' changes.
        If ManualEntryDetails IsNot Nothing AndAlso ManualEntryDetails.Count > 0 Then
            For Each detail As AddedDataSetDetail In ManualEntryDetails
                detail.DataElementID = Nothing
                detail.DataElement = Nothing
            Next
        End If
    End Sub


#End Region

#Region "Sub-Classes"

    ''' <summary>
    ''' Grid row for a stored detail. OnPageUpdated copies its population and WIC category edits
    ''' back to the model row.
    ''' </summary>
    Public Class DataSetDetail
        Implements INotifyPropertyChanged, IEligibilityDataSetDetail


        ''' <summary>
        ''' The setters raise PropertyChanged here, but no handler is attached yet, so building a
        ''' row does not dirty the page.
        ''' </summary>
        Public Sub New(ByVal data As PotentialEligibleDetail, ByVal dataLevelID As Integer)
            ID = data.ID
            UnitPopulation = data.Count
            WicCategoryID = data.WICCategoryID
            DataElement = ConvertToDisplayString(data, dataLevelID)
        End Sub

        Public Property ID As Integer
            Get
                Return m_ID
            End Get
            Set(ByVal value As Integer)
                m_ID = value
            End Set
        End Property


        ''' <summary>
        ''' Reads and writes the same field as ID. A null value is stored as -1.
        ''' </summary>
        Public Property DataElementID As Integer? Implements IEligibilityDataSetDetail.DataElementID
            Get
                Return m_ID
            End Get
            Set(ByVal value As Integer?)
                If value.HasValue Then m_ID = value.Value Else m_ID = -1
            End Set
        End Property
        Private m_ID As Integer = -1

        Public Property DataElement As String Implements IEligibilityDataSetDetail.DataElement
            Get
                Return m_DataElement
            End Get
            Set(ByVal value As String)
                m_DataElement = value
                RaisePropertyChanged("DataElement")
            End Set
        End Property
        Private m_DataElement As String


        Public Property UnitPopulation As Integer Implements IEligibilityDataSetDetail.UnitPopulation
            Get
                Return m_UnitPopulation
            End Get
            Set(ByVal value As Integer)
                m_UnitPopulation = value
                RaisePropertyChanged("UnitPopulation")
            End Set
        End Property
        Private m_UnitPopulation As Integer


        Public Property WicCategoryID As Integer? Implements IEligibilityDataSetDetail.WicCategoryID
            Get
                Return m_WicCategoryID
            End Get
            Set(value As Integer?)
                m_WicCategoryID = value
                RaisePropertyChanged("WicCategoryID")
            End Set
        End Property
        Private m_WicCategoryID As Integer?

        ''' <summary>
        ''' Looks the name up in the shared category list. An ID that is not in the list throws, and
        ''' 0 gives the blank name.
        ''' </summary>
        Public ReadOnly Property WicCategoryName As String Implements IEligibilityDataSetDetail.WicCategoryName
            Get
                Return If(WicCategoryID IsNot Nothing, WicCategories.Item(WicCategoryID.Value), String.Empty)
            End Get
        End Property

        Public Shared ReadOnly Property WicCategories As Dictionary(Of Integer, String)
            Get
                Return CaseloadEligibilityDataset.WicCategories
            End Get
        End Property

        ''' <summary>
        ''' Turns the column that matches the level into display text. ID based levels show the
        ''' cached name, or an empty string when the ID is null or unknown.
        ''' </summary>
        Private Shared Function ConvertToDisplayString(ByVal data As PotentialEligibleDetail, ByVal typeID As PotentialEligibleTypeEnum) As String
            Select Case typeID
                Case PotentialEligibleTypeEnum.LocalAgency
                    Return If(data.LocalAgencyID Is Nothing OrElse Not LocalAgencyNames.ContainsKey(data.LocalAgencyID.Value), String.Empty, LocalAgencyNames.Item(data.LocalAgencyID.Value))
                Case PotentialEligibleTypeEnum.Clinic
                    Return If(data.ClinicID Is Nothing OrElse Not ClinicNames.ContainsKey(data.ClinicID.Value), String.Empty, ClinicNames.Item(data.ClinicID.Value))
                Case PotentialEligibleTypeEnum.State
                    Return If(data.StateID Is Nothing OrElse Not StateNames.ContainsKey(data.StateID.Value), String.Empty, StateNames.Item(data.StateID.Value))
                Case PotentialEligibleTypeEnum.County
                    Return If(data.CountyID Is Nothing OrElse Not CountyNames.ContainsKey(data.CountyID.Value), String.Empty, CountyNames.Item(data.CountyID.Value))
                Case PotentialEligibleTypeEnum.ZipCode
                    ' ZIP values are passed through the shared US formatting helper.
                    Return US.FormatZipCode(data.ZipCode)
                Case PotentialEligibleTypeEnum.ZipPlusFour
                    Return US.FormatZipCode(data.ZipCodePlus4)
                Case PotentialEligibleTypeEnum.ZipCodeTabulationArea
                    Return data.ZCTA
                Case PotentialEligibleTypeEnum.CensusTract
                    Return data.CensusTract.ToString()
                Case Else
                    Return String.Empty
            End Select
        End Function

        Private Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class

    ''' <summary>
    ''' Row typed in manual mode or in the add popup. An element chosen from a dropdown is held in
    ''' DataElementID, and a typed element in DataElement.
    ''' </summary>
    Public Class AddedDataSetDetail
        Implements INotifyPropertyChanged, IEligibilityDataSetDetail

        Public Sub New()

        End Sub

        Public Property UnitPopulation As Integer Implements IEligibilityDataSetDetail.UnitPopulation
            Get
                Return m_UnitPopulation
            End Get
            Set(ByVal value As Integer)
                m_UnitPopulation = value
                RaisePropertyChanged("UnitPopulation")
            End Set
        End Property
        Private m_UnitPopulation As Integer


        Public Property WicCategoryID As Integer? Implements IEligibilityDataSetDetail.WicCategoryID
            Get
                Return m_WicCategoryID
            End Get
            Set(ByVal value As Integer?)
                m_WicCategoryID = value
                ' WicCategoryName is raised as well, because it is derived from the ID.
                RaisePropertyChanged("WicCategoryID", "WicCategoryName")
            End Set
        End Property
        Private m_WicCategoryID As Integer?

        Public Shared ReadOnly Property WicCategories As Dictionary(Of Integer, String)
            Get
                Return CaseloadEligibilityDataset.WicCategories
            End Get
        End Property

        Public ReadOnly Property WicCategoryName As String Implements IEligibilityDataSetDetail.WicCategoryName
            Get
                Return If(WicCategoryID IsNot Nothing, WicCategories.Item(WicCategoryID.Value), String.Empty)
            End Get
        End Property


        Public Property DataElementID As Integer? Implements IEligibilityDataSetDetail.DataElementID
            Get
                Return m_DataElementID
            End Get
            Set(ByVal value As Integer?)
                m_DataElementID = value
                ' ID and DataElement are raised too, since ID is derived from this value and
                ' bindings may show either one.
                RaisePropertyChanged("DataElementID", "DataElement", "ID")
            End Set
        End Property
        Private m_DataElementID As Integer?

        ''' <summary>
        ''' Presents the element ID as a plain integer, with -1 for none. Setting 0 or a negative
        ''' value clears the element ID.
        ''' </summary>
        Public Property ID As Integer
            Get
                Return If(m_DataElementID Is Nothing, -1, m_DataElementID.Value)
            End Get
            Set(ByVal value As Integer)
                If value > 0 Then
                    m_DataElementID = value
                Else
                    m_DataElementID = Nothing
                End If
            End Set
        End Property

        Public Property DataElement As String Implements IEligibilityDataSetDetail.DataElement
            Get
                Return m_DataElement
            End Get
            Set(ByVal value As String)
                m_DataElement = value
                RaisePropertyChanged("DataElement")
            End Set
        End Property
        Private m_DataElement As String


        ''' <summary>
        ''' Raises one notification for each name given.
        ''' </summary>
        Private Sub RaisePropertyChanged(ByVal ParamArray propertyNames() As String)
            For Each Name In propertyNames
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Name))
            Next
        End Sub
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class

    ''' <summary>
    ''' Shared shape of stored and manual rows, so that ValidateDetails and ConvertDataToModel
    ''' handle both kinds the same way.
    ''' </summary>
    Public Interface IEligibilityDataSetDetail
        Property DataElementID As Integer?
        Property DataElement As String
        Property UnitPopulation As Integer
        Property WicCategoryID As Integer?
        ReadOnly Property WicCategoryName As String
    End Interface

#End Region

End Class
