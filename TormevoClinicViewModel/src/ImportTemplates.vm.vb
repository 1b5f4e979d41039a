' Lets the user copy appointment templates and appointment types from a source clinic into a
' different destination clinic. When both clinics are chosen and differ, the source clinic's
' appointment types and template lists are loaded into cached collections. Each kind's checkbox
' then adds or removes that kind's rows in the single TemplatesVM list, and disabled templates are
' shown only while show-all is set. Row selection drives the select-all box, and errors are
' gathered under validation keys on the base class for the summary. For a resource-based
' destination, the appointment types that the chosen templates use are split in two:
' system-defined ones must already exist in the destination by name, and user-defined ones are
' mapped by the user in a popup before ContinueSave builds and sends one
' AppointmentTemplateImport.
Imports System.Collections.ObjectModel
Imports Tormevo.Framework.ExtensionMethods
Imports Tormevo.Framework.Framework.Commands
Imports Tormevo.Model
Imports Tormevo.Model.AppointmentModule
Imports Tormevo.Model.SystemConfiguration

Partial Public Class ImportTemplates
    Inherits ViewModelBase

#Region "Private Members"
    ''' <summary>
    ''' The five per-kind checkbox flags. InitializeSourceClinic writes these backing fields
    ''' directly rather than through the properties, so resetting them does not run the Load methods
    ''' against a row collection that is being replaced.
    ''' </summary>
    Private m_IsHoursOfOperationChecked As Boolean
    Private m_IsAssetChecked As Boolean
    Private m_IsClassChecked As Boolean
    Private m_IsNumberBasedChecked As Boolean
    Private m_IsResourceBasedChecked As Boolean
    ''' <summary>
    ''' The source clinic's appointment types as returned by the service. CombineAppointmentTypes
    ''' builds the check boxes from this list, and ContinueSave looks up type names in it.
    ''' </summary>
    Private m_AllSourceAppointmentTypeList As List(Of Model.AppointmentType)
    ''' <summary>
    ''' Template lists cached once per source load. The Load methods rebuild rows from these lists,
    ''' so toggling a checkbox or show-all does not call the service again.
    ''' </summary>
    Private _AssetTemplates As ObservableCollection(Of Model.AppointmentTemplateListItem)
    Private _HoursOfOpeartionTemplates As ObservableCollection(Of Model.AppointmentTemplateListItem)
    Private _NumberBasedTemplates As ObservableCollection(Of Model.AppointmentTemplateListItem)
    ''' <summary>
    ''' Earlier imports between the current source and destination pair. They are read on each
    ''' source load and read again after a successful import.
    ''' </summary>
    Private m_AppointmentTemplateImports As List(Of AppointmentTemplateImport)
    Private m_AppointmentSelectAllChecked As Boolean
    Private m_AppointmentTypeVisiable As Boolean
    ''' <summary>
    ''' The flag will help condut the check for Select All of 'Templates' and 'Appointment Types'
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsCheckSelectAll As Boolean
    ''' <summary>
    ''' True when both clinics keep templates of the same kind (resource based or number based).
    ''' When false, no number-based, resource-based or class templates are offered.
    ''' </summary>
    Private m_BothSelectedClinicsAreSameType As Boolean
#End Region


#Region "Methods"
    ''' <summary>
    ''' Resets the screen for a newly chosen clinic pair. The same-kind check must run before the
    ''' template lists are read, because it decides whether three of those lists are fetched or left
    ''' empty. The appointment types must be loaded before CombineAppointmentTypes turns them into
    ''' check boxes.
    ''' </summary>
    Private Sub InitializeSourceClinic(SourceClinicID As Integer)
        ' A new collection replaces the old rows. TemplatesVM is among the names raised at the
        ' end, so the view binds to the new instance.
        m_TemplatesVM = New ObservableCollection(Of ImportTemplateItems)
        m_IsHoursOfOperationChecked = False
        m_IsAssetChecked = False
        m_IsClassChecked = False
        m_IsNumberBasedChecked = False
        m_IsResourceBasedChecked = False
        m_IsCheckShowAll = False
        m_AppointmentSelectAllChecked = False
        m_AppointmentTypeVisiable = True
        m_IsCheckSelectAll = False
        SelectedSourceAndDestinationClinicIsSame()
        ' Fills the field that CombineAppointmentTypes reads on the next line.
        m_AllSourceAppointmentTypeList = Tormevo.Model.AppointmentModule.GetAllAppointmentTypes(SourceClinicID)
        CombineAppointmentTypes()
        _AssetTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)(Tormevo.Model.AppointmentModule.GetAllAssetTemplatesList(SourceClinicID))
        _HoursOfOpeartionTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)(Tormevo.Model.AppointmentModule.GetAllClinicHoursTemplatesList(SourceClinicID))

        ' When the kinds differ, the three lists are empty collections rather than Nothing. The
        ' Load methods and their LINQ queries still run on them and simply list no rows.
        If m_BothSelectedClinicsAreSameType Then
            _NumberBasedTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)(Tormevo.Model.AppointmentModule.GetAllNumberBasedAppointmentTemplates(SourceClinicID))
            _ResourceBasedTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)(Tormevo.Model.AppointmentModule.GetAllResourceBasedAppointmentTemplates(SourceClinicID))
            _ClassTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)(Tormevo.Model.AppointmentModule.GetAllNutritionEducationClassTemplatesList(SourceClinicID))
        Else
            _NumberBasedTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)()
            _ResourceBasedTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)()
            _ClassTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)()
        End If

        ' Reads the pair from SelectedSourceClinic and SelectedDestinationClinic, not from the
        ' argument. OnSelectedClinicsChanged passes the source clinic's ID, so the two agree.
        m_AppointmentTemplateImports = AppointmentTemplateImport.GetAppointmentTemplateImport(SelectedSourceClinic.ID, SelectedDestinationClinic.ID)

        ' Raised as one batch after every field is set, so bindings read a consistent state. The
        ' checkboxes come back unchecked, which matches the new, empty row collection.
        RaisePropertyChanged(New String() {"TemplatesVM", "IsHoursOfOperationChecked", "IsAssetChecked", "IsClassChecked", "IsNumberBasedChecked", "IsResourceBasedChecked", "IsCheckShowAll", "AppointmentSelectAllChecked", "AppointmentTypeVisiable", "IsCheckSelectAll"})
    End Sub

    ''' <summary>
    ''' Load clinic hours templates
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadHoursofOperationTemplateData()

        ' Rows of this kind are removed first in both branches. Running the method again, after
        ' the checkbox is set again or show-all changes, therefore never lists a template twice.
        If IsHoursOfOperationChecked Then
            ' ToList takes a snapshot of the matching rows. Removing items from m_TemplatesVM
            ' while enumerating a live query over that same collection would throw.
            Dim templateRecords = (From _item In m_TemplatesVM
                                   Where _item.TemplateType = Tormevo.Model.AppointmentModule.TemplateType.HoursOfOperation.StringValue()
                                   Select _item).ToList()

            For Each item As ImportTemplateItems In templateRecords
                m_TemplatesVM.Remove(item)
            Next


            ' Update Records from Templates DB
            Dim sourceConvertedList As List(Of AppointmentModule.AppointmentTemplateListItem) = (From _RT In _HoursOfOpeartionTemplates Order By _RT.Name Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList()
            ' Show-all decides which list is used. With three templates, one of them disabled, the
            ' default lists two rows and show-all lists all three, sorted by name either way.
            Dim filteredList As List(Of AppointmentModule.AppointmentTemplateListItem) = sourceConvertedList.Where(Function(_NB) _NB.IsEnabled).ToList()


            If m_IsCheckShowAll Then
                For Each _NB As AppointmentModule.AppointmentTemplateListItem In sourceConvertedList
                    Dim newTemplateItemVM As ImportTemplateItems = New ImportTemplateItems(_NB, Tormevo.Model.AppointmentModule.TemplateType.HoursOfOperation.StringValue)
                    ' Each new row reports its selection changes, which keeps the select-all box
                    ' in step with the rows.
                    AddHandler newTemplateItemVM.SelectionChanged, AddressOf OnSelectionChanged
                    m_TemplatesVM.Add(newTemplateItemVM)
                Next
            Else
                For Each _NB As AppointmentModule.AppointmentTemplateListItem In filteredList
                    Dim newTemplateItemVM As ImportTemplateItems = New ImportTemplateItems(_NB, Tormevo.Model.AppointmentModule.TemplateType.HoursOfOperation.StringValue)
                    AddHandler newTemplateItemVM.SelectionChanged, AddressOf OnSelectionChanged
                    m_TemplatesVM.Add(newTemplateItemVM)
                Next
            End If

        Else
            ' Unchecking drops only the rows carrying this kind's tag; rows of other kinds stay
            ' listed.
            Dim templateRecords = (From _item In m_TemplatesVM
                                  Where _item.TemplateType = Tormevo.Model.AppointmentModule.TemplateType.HoursOfOperation.StringValue()
                                  Select _item).ToList()

            For Each item As ImportTemplateItems In templateRecords
                m_TemplatesVM.Remove(item)
            Next
        End If

        ' Runs in both branches, after this kind's rows have changed.
        LoadTemplatesData()
    End Sub
    ''' <summary>
    ''' Load asset based templates
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadAssetTemplateData()

        ' Asset templates follow the same remove-then-add steps, keyed by the AssetType tag. Their
        ' list is fetched whatever the clinics' kinds.
        If IsAssetChecked Then
            Dim AssetTemplateRecords = (From _item In m_TemplatesVM
                                  Where _item.TemplateType = Tormevo.Model.AppointmentModule.TemplateType.AssetType.StringValue()
                                  Select _item).ToList()

            For Each item As ImportTemplateItems In AssetTemplateRecords
                m_TemplatesVM.Remove(item)
            Next
            ' Update Records from Templates DB
            Dim sourceAssetConvertedList As List(Of AppointmentModule.AppointmentTemplateListItem) = (From _RT In _AssetTemplates Order By _RT.Name Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList()
            Dim filteredAssetList As List(Of AppointmentModule.AppointmentTemplateListItem) = sourceAssetConvertedList.Where(Function(_NB) _NB.IsEnabled).ToList()
            If m_IsCheckShowAll Then
                For Each _NB As AppointmentModule.AppointmentTemplateListItem In sourceAssetConvertedList

                    Dim newTemplateItemVM As ImportTemplateItems = New ImportTemplateItems(_NB, Tormevo.Model.AppointmentModule.TemplateType.AssetType.StringValue)
                    AddHandler newTemplateItemVM.SelectionChanged, AddressOf OnSelectionChanged
                    m_TemplatesVM.Add(newTemplateItemVM)
                Next
            Else
                For Each _NB As AppointmentModule.AppointmentTemplateListItem In filteredAssetList

                    Dim newTemplateItemVM As ImportTemplateItems = New ImportTemplateItems(_NB, Tormevo.Model.AppointmentModule.TemplateType.AssetType.StringValue)
                    AddHandler newTemplateItemVM.SelectionChanged, AddressOf OnSelectionChanged
                    m_TemplatesVM.Add(newTemplateItemVM)
                Next
            End If


        Else
            Dim AssetTemplateRecords = (From _item In m_TemplatesVM
                                 Where _item.TemplateType = Tormevo.Model.AppointmentModule.TemplateType.AssetType.StringValue()
                                 Select _item).ToList()

            For Each item As ImportTemplateItems In AssetTemplateRecords
                m_TemplatesVM.Remove(item)
            Next
        End If

        LoadTemplatesData()
    End Sub
    ''' <summary>
    ''' Load number based templates
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadNumberBasedTemplateData()

        ' When the two clinics differ in kind, the cached number-based list is empty, so checking
        ' this box lists no rows.
        If IsNumberBasedChecked Then
            Dim templateRecords = (From _item In m_TemplatesVM
                                   Where _item.TemplateType = Tormevo.Model.AppointmentModule.TemplateType.NumberBased.StringValue()
                                   Select _item).ToList()

            For Each item As ImportTemplateItems In templateRecords
                m_TemplatesVM.Remove(item)
            Next


            ' Update Records from Templates DB
            Dim sourceNumberBasedConvertedList As List(Of AppointmentModule.AppointmentTemplateListItem) = (From _RT In _NumberBasedTemplates Order By _RT.Name Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList()
            Dim filteredList As List(Of AppointmentModule.AppointmentTemplateListItem) = sourceNumberBasedConvertedList.Where(Function(_NB) _NB.IsEnabled).ToList()


            If m_IsCheckShowAll Then
                For Each _NB As AppointmentModule.AppointmentTemplateListItem In sourceNumberBasedConvertedList
                    Dim newTemplateItemVM As ImportTemplateItems = New ImportTemplateItems(_NB, Tormevo.Model.AppointmentModule.TemplateType.NumberBased.StringValue)
                    AddHandler newTemplateItemVM.SelectionChanged, AddressOf OnSelectionChanged
                    m_TemplatesVM.Add(newTemplateItemVM)
                Next
            Else
                For Each _NB As AppointmentModule.AppointmentTemplateListItem In filteredList
                    Dim newTemplateItemVM As ImportTemplateItems = New ImportTemplateItems(_NB, Tormevo.Model.AppointmentModule.TemplateType.NumberBased.StringValue)
                    AddHandler newTemplateItemVM.SelectionChanged, AddressOf OnSelectionChanged
                    m_TemplatesVM.Add(newTemplateItemVM)
                Next
            End If

        Else
            Dim templateRecords = (From _item In m_TemplatesVM
                                  Where _item.TemplateType = Tormevo.Model.AppointmentModule.TemplateType.NumberBased.StringValue()
                                  Select _item).ToList()

            For Each item As ImportTemplateItems In templateRecords
                m_TemplatesVM.Remove(item)
            Next
        End If

        LoadTemplatesData()
    End Sub

#End Region

#Region "Bound Properties"

    ''' <summary>The template rows listed for import, of every kind whose box is checked.</summary>
    Public ReadOnly Property TemplatesVM As ObservableCollection(Of ImportTemplateItems)
        Get
            Return m_TemplatesVM
        End Get
    End Property

    ''' <summary>Lists (or drops) the source clinic's hours of operation templates.</summary>
    Public Property IsHoursOfOperationChecked As Boolean
        Get
            Return m_IsHoursOfOperationChecked
        End Get
        Set(value As Boolean)
            ' The field is set before the Load method runs, because that method reads the property
            ' to choose between adding and removing rows. The change notification follows the row
            ' update.
            m_IsHoursOfOperationChecked = value
            LoadHoursofOperationTemplateData()
            RaisePropertyChanged("IsHoursOfOperationChecked")
        End Set
    End Property

    ''' <summary>Lists (or drops) the source clinic's asset templates.</summary>
    Public Property IsAssetChecked As Boolean
        Get
            Return m_IsAssetChecked
        End Get
        Set(value As Boolean)
            m_IsAssetChecked = value
            LoadAssetTemplateData()
            RaisePropertyChanged("IsAssetChecked")
        End Set
    End Property

    ''' <summary>Lists (or drops) the source clinic's nutrition education class templates.</summary>
    Public Property IsClassChecked As Boolean
        Get
            Return m_IsClassChecked
        End Get
        Set(value As Boolean)
            m_IsClassChecked = value
            ' Same order as the other kind setters: field first, then the rows, then the
            ' notification.
            LoadClassTemplateData()
            RaisePropertyChanged("IsClassChecked")
        End Set
    End Property

    ''' <summary>Lists (or drops) the source clinic's number-based appointment templates.</summary>
    Public Property IsNumberBasedChecked As Boolean
        Get
            Return m_IsNumberBasedChecked
        End Get
        Set(value As Boolean)
            m_IsNumberBasedChecked = value
            LoadNumberBasedTemplateData()
            RaisePropertyChanged("IsNumberBasedChecked")
        End Set
    End Property

    ''' <summary>Lists (or drops) the source clinic's resource-based appointment templates.</summary>
    Public Property IsResourceBasedChecked As Boolean
        Get
            Return m_IsResourceBasedChecked
        End Get
        Set(value As Boolean)
            m_IsResourceBasedChecked = value
            ' Resource-based rows come from a list that stays empty when the clinics differ in
            ' kind.
            LoadResourceBasedTemplateData()
            RaisePropertyChanged("IsResourceBasedChecked")
        End Set
    End Property

    ''' <summary>The import button is enabled while template rows are listed.</summary>
    Public Property IsImportButtonEnabled As Boolean
        Get
            Return m_IsImportButtonEnabled
        End Get
        Set(value As Boolean)
            m_IsImportButtonEnabled = value
            RaisePropertyChanged("IsImportButtonEnabled")
        End Set
    End Property
    Private m_IsImportButtonEnabled As Boolean

    ''' <summary>The user-defined appointment types of the selected templates, to be mapped to the destination clinic's.</summary>
    Public ReadOnly Property MappingAppointmentTypes As List(Of MappingAppoitmentTypeItems)
        Get
            Return m_MappingAppointmentTypes
        End Get
    End Property

    ''' <summary>Shows the appointment type mapping popup.</summary>
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' A template row was ticked or unticked: the select-all box follows whether every listed
    ''' row is selected.
    ''' </summary>
    Private Sub OnSelectionChanged()
        ' The box is ticked only when there is at least one row and every row is selected. With
        ' three rows and two selected it clears, and an empty list also gives false.
        m_IsCheckSelectAll = m_TemplatesVM IsNot Nothing AndAlso m_TemplatesVM.Count > 0 AndAlso m_TemplatesVM.All(Function(_Item) _Item.Selected)
        RaisePropertyChanged("IsCheckSelectAll")
    End Sub

#End Region

#Region "Clinics, Validation and Import"

    ''' <summary>The active clinics, to choose the source and the destination clinic from.</summary>
    Public ReadOnly Property Clinics As List(Of Model.Clinic) = Model.Clinic.GetAllClinics(False)

    ''' <summary>Imports the selected templates and appointment types into the destination clinic.</summary>
    Public ReadOnly Property ImportCommand As ICommand
        Get
            ' Each read builds a new RelayCommand without a can-execute predicate, unlike
            ' ImportHistoryCommand, so the command itself does not disable the button.
            Return New RelayCommand(Sub(_O) ImportingTemplatesDestinationSelectedClininc())
        End Get
    End Property

    ''' <summary>Lists the disabled templates of the checked kinds too.</summary>
    Public Property IsCheckShowAll As Boolean
        Get
            Return m_IsCheckShowAll
        End Get
        Set(value As Boolean)
            ' The field is stored before GetTemplateDataShowAllChecked runs, since the Load
            ' methods read m_IsCheckShowAll to pick between the full list and the enabled-only
            ' list.
            m_IsCheckShowAll = value
            GetTemplateDataShowAllChecked()
            RaisePropertyChanged("IsCheckShowAll")
        End Set
    End Property

    ''' <summary>Every listed template row is selected; setting it selects (or clears) them all.</summary>
    Public Property IsCheckSelectAll As Boolean
        Get
            Return m_IsCheckSelectAll
        End Get
        Set(value As Boolean)
            ' A missing collection is treated as empty. The field is set after the loop, so the
            ' box shows the value the user chose, whatever OnSelectionChanged computed while rows
            ' changed. On an empty list, ticking the box leaves it ticked, whereas
            ' OnSelectionChanged would compute false.
            For Each _Item In If(m_TemplatesVM, New ObservableCollection(Of ImportTemplateItems))
                _Item.Selected = value
            Next
            m_IsCheckSelectAll = value
            RaisePropertyChanged("IsCheckSelectAll")
        End Set
    End Property

    ''' <summary>Ticks (or clears) every appointment type of the source clinic.</summary>
    Public Property AppointmentSelectAllChecked As Boolean
        Get
            Return m_AppointmentSelectAllChecked
        End Get
        Set(value As Boolean)
            ' Touches only the appointment type check boxes; template rows and IsCheckSelectAll
            ' are left as they are.
            For Each _Type In If(m_SelectedAppointmentTypeList, New List(Of AppointmentTypes))
                _Type.Checked = value
            Next
            m_AppointmentSelectAllChecked = value
            RaisePropertyChanged("AppointmentSelectAllChecked")
        End Set
    End Property

    ''' <summary>The appointment types are shown once a source clinic's are loaded.</summary>
    Public ReadOnly Property AppointmentTypeVisiable As Boolean
        Get
            Return m_AppointmentTypeVisiable
        End Get
    End Property

    ''' <summary>Goes on with the import once the user-defined appointment types are mapped (the mapping popup).</summary>
    Public ReadOnly Property ContinueImportCommand As ICommand
        Get
            ' ContinueSave's Boolean result is dropped here. Its outcome shows only through
            ' validation errors, status messages and the popup state.
            Return New RelayCommand(Sub(_O) ContinueSave())
        End Get
    End Property

    ''' <summary>The clinic whose templates are listed for import.</summary>
    Public Property SelectedSourceClinic As Model.Clinic
        Get
            Return m_SelectedSourceClinic
        End Get
        Set(value As Model.Clinic)
            ' The field is set before OnSelectedClinicsChanged, so validation and the reload see
            ' the new clinic; the destination setter keeps the same order. Changing either clinic
            ' reloads the source data, because the same-kind check and the import history depend
            ' on both clinics.
            m_SelectedSourceClinic = value
            OnSelectedClinicsChanged()
            RaisePropertyChanged("SelectedSourceClinic")
        End Set
    End Property
    Private m_SelectedSourceClinic As Model.Clinic

    ''' <summary>The clinic the templates are imported into.</summary>
    Public Property SelectedDestinationClinic As Model.Clinic
        Get
            Return m_SelectedDestinationClinic
        End Get
        Set(value As Model.Clinic)
            m_SelectedDestinationClinic = value
            OnSelectedClinicsChanged()
            RaisePropertyChanged("SelectedDestinationClinic")
        End Set
    End Property
    Private m_SelectedDestinationClinic As Model.Clinic

    ''' <summary>
    ''' With both clinics chosen and different, the source clinic's templates and appointment
    ''' types are loaded afresh; the same clinic twice is an error.
    ''' </summary>
    Private Sub OnSelectedClinicsChanged()
        ' Validation runs first and on every change, so a missing or repeated clinic is flagged
        ' even when no reload happens. With the same clinic chosen twice, the earlier lists stay
        ' as they were.
        CheckPreSaveValidation()
        If m_SelectedSourceClinic IsNot Nothing AndAlso m_SelectedDestinationClinic IsNot Nothing AndAlso
           m_SelectedSourceClinic.ID <> m_SelectedDestinationClinic.ID Then
            InitializeSourceClinic(m_SelectedSourceClinic.ID)
        End If
        ' Refreshed after both the validation and any reload, so the summary matches the errors
        ' now held.
        UpdateValidationErrorSummary()
    End Sub

    ''' <summary>
    ''' Both clinics are required and must differ.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ' Both keys are cleared first so errors from an earlier choice do not pile up. The
        ' same-clinic error goes on the destination, and only when both clinics are chosen: source
        ' and destination both with ID 7 give one SameAsClinic error on SelectedDestinationClinic.
        ClearValidationErrors("SelectedSourceClinic")
        ClearValidationErrors("SelectedDestinationClinic")
        If m_SelectedSourceClinic Is Nothing Then
            AddValidationError("SelectedSourceClinic", StringTable.Appointment.ExportAndImport.Importing.ValidationErrorMessages.SelectSourceClinic, MessageType.Erratum)
        End If
        If m_SelectedDestinationClinic Is Nothing Then
            AddValidationError("SelectedDestinationClinic", StringTable.Appointment.ExportAndImport.Importing.ValidationErrorMessages.SelectDestinationClinic, MessageType.Erratum)
        ElseIf m_SelectedSourceClinic IsNot Nothing AndAlso m_SelectedSourceClinic.ID = m_SelectedDestinationClinic.ID Then
            AddValidationError("SelectedDestinationClinic", StringTable.Appointment.ExportAndImport.Importing.ValidationErrorMessages.SameAsClinic, MessageType.Erratum)
        End If
        ' Both names are raised so both bound fields refresh their error state.
        RaisePropertyChanged("SelectedSourceClinic", "SelectedDestinationClinic")
    End Sub

    ''' <summary>
    ''' Whether the two clinics keep the same kind of appointment templates (both resource based
    ''' or both number based); the destination's kind decides how the import is set up.
    ''' </summary>
    Private Sub SelectedSourceAndDestinationClinicIsSame()
        ' A missing clinic or configuration counts as number based, so with neither clinic chosen
        ' the two compare as the same kind. m_IsResourceBasedClinic keeps the destination's kind
        ' for the later import steps.
        Dim sourceIsResourceBased As Boolean = IsResourceBased(m_SelectedSourceClinic)
        m_IsResourceBasedClinic = IsResourceBased(m_SelectedDestinationClinic)
        m_BothSelectedClinicsAreSameType = (sourceIsResourceBased = m_IsResourceBasedClinic)
    End Sub

    Private Shared Function IsResourceBased(Clinic As Model.Clinic) As Boolean
        ' Returns false, rather than throwing, for a missing clinic or a missing configuration.
        Return Clinic IsNot Nothing AndAlso Clinic.Configuration IsNot Nothing AndAlso Clinic.Configuration.UsesResourceBasedTemplates
    End Function

    ''' <summary>
    ''' The source clinic's appointment types, each one a check box of its own (none checked).
    ''' </summary>
    Private Sub CombineAppointmentTypes()
        ' A missing list gives no check boxes. Types appear in DisplayOrder, each unchecked and
        ' keeping whether it is system defined, and the property is raised so the view binds to
        ' the new list.
        m_SelectedAppointmentTypeList = If(m_AllSourceAppointmentTypeList, New List(Of Model.AppointmentType)).
            OrderBy(Function(_AT) _AT.DisplayOrder).
            Select(Function(_AT) New AppointmentTypes(_AT.Name, _AT.ID, False, _AT.IsSystemDefined)).ToList()
        RaisePropertyChanged("SelectedAppointmentTypeList")
    End Sub

    ''' <summary>The source clinic's appointment types to tick for import.</summary>
    Public ReadOnly Property SelectedAppointmentTypeList As List(Of AppointmentTypes)
        Get
            Return m_SelectedAppointmentTypeList
        End Get
    End Property

    ''' <summary>
    ''' AtleastSelectOneTemplate: a listed template row or an appointment type must be ticked.
    ''' </summary>
    Private Overloads Sub Validate(PropertyName As String)
        ' Only the AtleastSelectOneTemplate key is handled; any other name does nothing. The check
        ' passes if one row is selected or one appointment type is ticked, so no rows selected
        ' with one type ticked still passes.
        Select Case PropertyName
            Case "AtleastSelectOneTemplate"
                ClearValidationErrors(PropertyName)
                Dim anyTemplate As Boolean = m_TemplatesVM IsNot Nothing AndAlso m_TemplatesVM.Any(Function(_T) _T.Selected)
                Dim anyAppointmentType As Boolean = m_SelectedAppointmentTypeList IsNot Nothing AndAlso m_SelectedAppointmentTypeList.Any(Function(_AT) _AT.Checked)
                If Not anyTemplate AndAlso Not anyAppointmentType Then
                    AddValidationError(PropertyName, StringTable.Appointment.ExportAndImport.Importing.ValidationErrorMessages.AtleastSelectOne, MessageType.Erratum)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' A kind of template must be checked, or an appointment type ticked.
    ''' </summary>
    Private Sub ValidateIfAnyTemplateExist()
        ' Checks the kind checkboxes, not the rows. A kind that is checked but lists no rows, or
        ' has none selected, still passes here; Validate covers row selection.
        ClearValidationErrors("TemplateType")
        Dim anyKind As Boolean = IsHoursOfOperationChecked OrElse IsAssetChecked OrElse IsClassChecked OrElse IsNumberBasedChecked OrElse IsResourceBasedChecked
        Dim anyAppointmentType As Boolean = m_SelectedAppointmentTypeList IsNot Nothing AndAlso m_SelectedAppointmentTypeList.Any(Function(_AT) _AT.Checked)
        If Not anyKind AndAlso Not anyAppointmentType Then
            AddValidationError("TemplateType", StringTable.Appointment.ExportAndImport.Importing.ValidationErrorMessages.TemplateType, MessageType.Erratum)
        End If
    End Sub

    ''' <summary>
    ''' No selected template may carry the name of a destination template of the same kind (in
    ''' any case); the names found are listed with the error.
    ''' </summary>
    Private Sub ValidateIfAnyTemplateNamesExist()
        ClearValidationErrors("TemplateName")
        ' Without a destination there is nothing to compare against, and the key stays cleared.
        If m_SelectedDestinationClinic Is Nothing Then Return
        Dim destinationID As Integer = m_SelectedDestinationClinic.ID
        Dim usedNames As New List(Of String)
        ' For one kind, collects the selected names that match a destination template name,
        ' ignoring case. The destination list is fetched only when that kind has selections, so
        ' the service is called only for kinds in use.
        Dim collect = Sub(Selected As Dictionary(Of Integer, String), DestinationTemplates As Func(Of List(Of Model.AppointmentTemplateListItem)))
                          If Selected Is Nothing OrElse Selected.Count = 0 Then Return
                          Dim existing = DestinationTemplates()
                          ' Example: selected names Morning and Late, checked against a
                          ' destination template named MORNING, add only Morning.
                          usedNames.AddRange(Selected.Values.Where(Function(_Name) existing.Any(Function(_T) String.Equals(_T.Name, _Name, StringComparison.OrdinalIgnoreCase))))
                      End Sub
        ' Each kind is compared only with destination templates of the same kind, so a name used
        ' by an asset template does not block an hours of operation template.
        collect(_SourceClinicHoursofOperationTemplatedIDAndName, Function() Tormevo.Model.AppointmentModule.GetAllClinicHoursTemplatesList(destinationID))
        collect(_SourceClinicAssetTemplatedIDAndName, Function() Tormevo.Model.AppointmentModule.GetAllAssetTemplatesList(destinationID))
        collect(_SourceClinicNumberbasedTemplatedIDAndName, Function() Tormevo.Model.AppointmentModule.GetAllNumberBasedAppointmentTemplates(destinationID))
        collect(_SourceClinicResourcebasedTemplatedIDAndName, Function() Tormevo.Model.AppointmentModule.GetAllResourceBasedAppointmentTemplates(destinationID))
        collect(_SourceClinicClassTemplatedIDAndName, Function() Tormevo.Model.AppointmentModule.GetAllNutritionEducationClassTemplatesList(destinationID))
        If usedNames.Count > 0 Then
            ' One error lists every name found, joined by commas.
            AddValidationError("TemplateName", StringTable.Appointment.Templates.ValidationErrorMessages.DuplicateName & " (" & String.Join(", ", usedNames) & ")", MessageType.Erratum)
        End If
    End Sub

    ''' <summary>
    ''' The system-defined appointment types the templates use must exist (by name) in the
    ''' destination clinic, as they are matched there rather than mapped.
    ''' </summary>
    Private Sub ValidateOnSystemAppointments(SystemDefinedAppointmentTypes As List(Of Model.AppointmentType))
        ClearValidationErrors("SystemDefinedAppointmentTypes")
        ' Returns early, with the key cleared, when there are no system-defined types or no
        ' destination.
        If SystemDefinedAppointmentTypes Is Nothing OrElse SystemDefinedAppointmentTypes.Count = 0 OrElse m_SelectedDestinationClinic Is Nothing Then Return
        Dim destinationTypes = Tormevo.Model.AppointmentModule.GetAllAppointmentTypes(m_SelectedDestinationClinic.ID)
        ' A type counts as present only if the destination has a system-defined type with the same
        ' name, ignoring case; a user-defined type of that name does not count. Example: the
        ' source uses system types A and B and the destination has system type a, so B is
        ' reported.
        Dim missing = SystemDefinedAppointmentTypes.Where(Function(_AT) Not destinationTypes.Any(Function(_D) _D.IsSystemDefined AndAlso String.Equals(_D.Name, _AT.Name, StringComparison.OrdinalIgnoreCase))).
            Select(Function(_AT) _AT.Name).ToList()
        If missing.Count > 0 Then
            AddValidationError("SystemDefinedAppointmentTypes", StringTable.Appointment.ExportAndImport.Importing.ValidationErrorMessages.MapAllAppointmentTypes & " (" & String.Join(", ", missing) & ")", MessageType.Erratum)
        End If
    End Sub

    ''' <summary>
    ''' Resource-based destination: the appointment types of the selected resource-based and
    ''' number-based templates are collected (each resource-based template keeps its own type
    ''' IDs); system-defined ones are checked, user-defined ones go to the mapping popup, or the
    ''' import runs at once when there are none.
    ''' </summary>
    Private Sub SetUpResourcebasedTemplateData()
        ' Types are kept once per ID, so two templates that both use type 5 give one entry and one
        ' mapping row.
        Dim userDefinedTypes As New List(Of Model.AppointmentType)
        Dim systemDefinedTypes As New List(Of Model.AppointmentType)
        ' Number-based template IDs are walked after the resource-based ones. Only resource-based
        ' templates are keys in m_SelectedResourceBasedIDs, so only they record their type IDs.
        Dim templateIDs As New List(Of Integer)(m_SelectedResourceBasedIDs.Keys)
        templateIDs.AddRange(m_SelectedNumberBasedIDs)
        For Each _TemplateID In templateIDs
            Dim template As AppointmentSlotTemplate = Tormevo.Model.AppointmentModule.GetAppointmentSlotTemplate(_TemplateID)
            ' Missing slot or link lists are treated as empty, and links without a loaded
            ' appointment type are skipped.
            For Each _Slot In If(template.TimeSlots, New List(Of Model.AppointmentSlotTemplateTimeSlot))
                For Each _Link In If(_Slot.AppointmentTypes, New List(Of Model.AppointmentSlotTemplateTimeSlotAppointmentType))
                    If _Link.AppointmentType Is Nothing Then Continue For
                    Dim typeID As Integer = _Link.AppointmentTypeID
                    ' The Contains check keeps each type ID once per template.
                    If m_SelectedResourceBasedIDs.ContainsKey(_TemplateID) AndAlso Not m_SelectedResourceBasedIDs(_TemplateID).Contains(typeID) Then
                        m_SelectedResourceBasedIDs(_TemplateID).Add(typeID)
                    End If
                    Dim target = If(_Link.AppointmentType.IsSystemDefined, systemDefinedTypes, userDefinedTypes)
                    If Not target.Any(Function(_AT) _AT.ID = typeID) Then target.Add(_Link.AppointmentType)
                Next
            Next
        Next

        ValidateOnSystemAppointments(systemDefinedTypes)
        ' The popup or the import follows only when IsValid holds after the system-type check.
        If IsValid Then
            If userDefinedTypes.Count > 0 Then
                m_MappingAppointmentTypes = New List(Of MappingAppoitmentTypeItems)
                ' ContinueSave requires a mapping for each of these IDs before it sends anything.
                _UserDefinedAppointmentTypeIDs = userDefinedTypes.Select(Function(_AT) _AT.ID).ToList()
                For Each _Type In userDefinedTypes
                    Dim mappingItem As New MappingAppoitmentTypeItems(_Type, SelectedDestinationClinic.ID)
                    ' These handlers keep m_SelectedMappingAppointmentIDs in step with each row's
                    ' choice.
                    AddHandler mappingItem.UserDefinedAppointmentTypeChanged, AddressOf OnUserDefinedAppointmentTypeChanged
                    AddHandler mappingItem.UserDefinedAppointmentTypeDeleteChanged, AddressOf OnUserDefinedAppointmentTypeDeleteChanged
                    m_MappingAppointmentTypes.Add(mappingItem)
                Next
                RaisePropertyChanged("MappingAppointmentTypes")
                ShowPopup = True
            Else
                ' With no user-defined types there is nothing to map, so the import is sent
                ' without the popup.
                ContinueSave()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A mapping row got a destination type (or, adding a new one, the source type's name for
    ''' the type to be created): it replaces the row's earlier mapping.
    ''' </summary>
    Private Sub OnUserDefinedAppointmentTypeChanged(SelectedMappingAppointmentType As MappingAppoitmentTypeItems, IsAddingNew As Boolean)
        ' A mapping is a tuple of the source type ID, the destination type ID (Nothing when a new
        ' type is to be created) and a name.
        Dim sourceTypeID As Integer = SelectedMappingAppointmentType.AppointmentTypeModel.ID
        ' Removing first keeps at most one mapping per source type, so a new choice replaces the
        ' earlier one. If the row has neither a new type nor a chosen destination, the source type
        ' is left unmapped.
        m_SelectedMappingAppointmentIDs.RemoveAll(Function(_M) _M.Item1 = sourceTypeID)
        If IsAddingNew Then
            m_SelectedMappingAppointmentIDs.Add(Tuple.Create(sourceTypeID, CType(Nothing, Integer?), SelectedMappingAppointmentType.AppointmentTypeModel.Name))
        ElseIf SelectedMappingAppointmentType.SelectedUserDefinedAppointmentTypeList IsNot Nothing Then
            Dim destinationType = SelectedMappingAppointmentType.SelectedUserDefinedAppointmentTypeList
            m_SelectedMappingAppointmentIDs.Add(Tuple.Create(sourceTypeID, New Integer?(destinationType.ID), destinationType.Name))
        End If
        ' Clears the error left by an earlier incomplete mapping; ContinueSave checks the mappings
        ' again.
        ClearValidationErrors("MappingAppointmentTypes")
        UpdateValidationErrorSummary()
    End Sub

    ''' <summary>A mapping row was cleared: the source type is unmapped again.</summary>
    Private Sub OnUserDefinedAppointmentTypeDeleteChanged(SelectedMappingAppointmentType As MappingAppoitmentTypeItems, IsAddingNew As Boolean)
        Dim sourceTypeID As Integer = SelectedMappingAppointmentType.AppointmentTypeModel.ID
        ' Validation errors are not touched here; an unmapped type is reported on the next
        ' ContinueSave.
        m_SelectedMappingAppointmentIDs.RemoveAll(Function(_M) _M.Item1 = sourceTypeID)
    End Sub

    Private Sub UpdateValidationErrorSummary()
        ' The summary shows while any validation error is held, under any key.
        IsValidationErrorSummaryVisible = ValidationErrors.Count > 0
    End Sub

    ''' <summary>
    ''' The import: every user-defined appointment type of the templates must be mapped; the
    ''' selected templates of each kind, the mapped types and the ticked user-defined types (to be
    ''' created in the destination clinic when not mapped) are sent, and the import history is
    ''' read again. Returns whether the import was made.
    ''' </summary>
    Private Function ContinueSave() As Boolean
        ClearValidationErrors("MappingAppointmentTypes")
        ' A type counts as unmapped when no tuple names it as its source. For example, with types
        ' 5 and 9 and only 5 mapped, 9 is left over, the error is added and nothing is sent.
        Dim unmapped = If(_UserDefinedAppointmentTypeIDs, New List(Of Integer)).Where(Function(_ID) Not m_SelectedMappingAppointmentIDs.Any(Function(_M) _M.Item1 = _ID)).ToList()
        If unmapped.Count > 0 Then
            AddValidationError("MappingAppointmentTypes", StringTable.Appointment.ExportAndImport.Importing.ValidationErrorMessages.MapAllAppointmentTypes, MessageType.Erratum)
            UpdateValidationErrorSummary()
            Return False
        End If

        ' One import request carries all the template rows and appointment type rows.
        Dim import As New AppointmentTemplateImport With {
            .SourceClinic = SelectedSourceClinic,
            .DestinationClinic = SelectedDestinationClinic,
            .AppointmentTemplateImportTemplates = New List(Of AppointmentTemplateImportTemplate),
            .AppointmentTemplateImportAppointmentTypes = New List(Of AppointmentTemplateImportAppointmentType)}
        ' Adds one row per selected template of a kind. The dictionary maps template ID to name, a
        ' missing dictionary adds nothing, and the kind is stored as the integer value of its
        ' enum.
        Dim addTemplates = Sub(Selected As Dictionary(Of Integer, String), Kind As Tormevo.Model.AppointmentModule.TemplateType)
                               For Each _Entry In If(Selected, New Dictionary(Of Integer, String))
                                   import.AppointmentTemplateImportTemplates.Add(New AppointmentTemplateImportTemplate With {.SourceTemplateID = _Entry.Key, .TemplateName = _Entry.Value, .TemplateTypeID = CInt(Kind)})
                               Next
                           End Sub
        addTemplates(_SourceClinicHoursofOperationTemplatedIDAndName, Tormevo.Model.AppointmentModule.TemplateType.HoursOfOperationTemplate)
        addTemplates(_SourceClinicAssetTemplatedIDAndName, Tormevo.Model.AppointmentModule.TemplateType.AssetTemplate)
        addTemplates(_SourceClinicNumberbasedTemplatedIDAndName, Tormevo.Model.AppointmentModule.TemplateType.NumberBasedAppointmentTemplate)
        addTemplates(_SourceClinicResourcebasedTemplatedIDAndName, Tormevo.Model.AppointmentModule.TemplateType.ResourceBasedAppointmentTemplate)
        addTemplates(_SourceClinicClassTemplatedIDAndName, Tormevo.Model.AppointmentModule.TemplateType.NonEmployeeTemplate)

        ' Mapped types go first, each with its destination ID, or with none when a new type is to
        ' be created.
        For Each _Mapping In m_SelectedMappingAppointmentIDs
            import.AppointmentTemplateImportAppointmentTypes.Add(New AppointmentTemplateImportAppointmentType With {.SourceAppointmentTypeID = _Mapping.Item1, .DestinationAppointmentTypeID = _Mapping.Item2, .AppointmentTypeName = _Mapping.Item3})
        Next
        ' Ticked user-defined types already carried by a mapping are skipped, so no source type
        ' appears twice. The rest go without a destination ID and with their source name, or with
        ' no name when the ID is not among the source clinic's types.
        For Each _TypeID In If(m_SelectedUserDefinedAppointmentTypeIDs, New List(Of Integer))
            If import.AppointmentTemplateImportAppointmentTypes.Any(Function(_T) _T.SourceAppointmentTypeID = _TypeID) Then Continue For
            Dim sourceType = m_AllSourceAppointmentTypeList.FirstOrDefault(Function(_AT) _AT.ID = _TypeID)
            import.AppointmentTemplateImportAppointmentTypes.Add(New AppointmentTemplateImportAppointmentType With {.SourceAppointmentTypeID = _TypeID, .AppointmentTypeName = If(sourceType Is Nothing, Nothing, sourceType.Name)})
        Next

        ' A FaultException from the service leaves the popup open and the selections unchanged,
        ' posts a warning and returns False. Other exceptions are not caught here.
        Try
            AppointmentTemplateImport.ImportTemplates(import)
        Catch ex As System.ServiceModel.FaultException
            PostStatusMessage(StringTable.Appointment.ExportAndImport.Importing.InformationMessages.SaveFail, Events.StatusMessageTypeEnum.Warning)
            Return False
        End Try

        ' Reached only on success: the popup closes, this pair's history is read again and a
        ' success message is posted.
        ShowPopup = False
        m_AppointmentTemplateImports = AppointmentTemplateImport.GetAppointmentTemplateImport(SelectedSourceClinic.ID, SelectedDestinationClinic.ID)
        PostStatusMessage(StringTable.Appointment.ExportAndImport.Importing.InformationMessages.SaveSuccess)
        Return True
    End Function

#End Region

    ''' <summary>
    ''' The imports made into the destination clinic, shown as a popup (ImportTemplateHistory.ShowHistoryPopup).
    ''' </summary>
    Public Property ImportTemplateHistoryVM As ImportTemplateHistory

    Public ReadOnly Property ImportHistoryCommand As ICommand
        Get
            ' The history command can run only while a destination clinic is chosen.
            Return New RelayCommand(AddressOf OnImportHistory, Function(_O) SelectedDestinationClinic IsNot Nothing)
        End Get
    End Property

    Private Sub OnImportHistory(Obj As Object)
        ' Each click builds a new history view model for the current destination and opens it at
        ' once. Raising the property lets the view bind to the new instance.
        ImportTemplateHistoryVM = New ImportTemplateHistory(SelectedDestinationClinic.ID) With {.ShowHistoryPopup = True}
        RaisePropertyChanged("ImportTemplateHistoryVM")
    End Sub

End Class
