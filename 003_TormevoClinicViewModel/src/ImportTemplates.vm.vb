Imports System.Collections.ObjectModel
Imports Tormevo.Framework.ExtensionMethods
Imports Tormevo.Framework.Framework.Commands
Imports Tormevo.Model
Imports Tormevo.Model.AppointmentModule
Imports Tormevo.Model.SystemConfiguration

Partial Public Class ImportTemplates
    Inherits ViewModelBase

#Region "Private Members"
    Private m_IsHoursOfOperationChecked As Boolean
    Private m_IsAssetChecked As Boolean
    Private m_IsClassChecked As Boolean
    Private m_IsNumberBasedChecked As Boolean
    Private m_IsResourceBasedChecked As Boolean
    Private m_AllSourceAppointmentTypeList As List(Of Model.AppointmentType)
    Private _AssetTemplates As ObservableCollection(Of Model.AppointmentTemplateListItem)
    Private _HoursOfOpeartionTemplates As ObservableCollection(Of Model.AppointmentTemplateListItem)
    Private _NumberBasedTemplates As ObservableCollection(Of Model.AppointmentTemplateListItem)
    Private m_AppointmentTemplateImports As List(Of AppointmentTemplateImport)
    Private m_AppointmentSelectAllChecked As Boolean
    Private m_AppointmentTypeVisiable As Boolean
    ''' <summary>
    ''' DE18031
    ''' This was done for User Story US3666
    ''' The flag will help condut the check for Select All of 'Templates' and 'Appointment Types'
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsCheckSelectAll As Boolean
    Private m_BothSelectedClinicsAreSameType As Boolean
#End Region


#Region "Methods"
    ''' <summary>
    ''' Backing fields are written directly, so the bound properties are only notified once, by
    ''' the single RaisePropertyChanged at the end. All checkboxes start cleared and
    ''' m_TemplatesVM starts empty for the new source clinic.
    ''' </summary>
    Private Sub InitializeSourceClinic(SourceClinicID As Integer)
        m_TemplatesVM = New ObservableCollection(Of ImportTemplateItems)
        m_IsHoursOfOperationChecked = False
        m_IsAssetChecked = False
        m_IsClassChecked = False
        m_IsNumberBasedChecked = False
        m_IsResourceBasedChecked = False
        m_IsCheckShowAll = False
        m_AppointmentSelectAllChecked = False
        m_AppointmentTypeVisiable = True
        m_IsCheckSelectAll = False ' DE18031
        ' Keep this ahead of the m_BothSelectedClinicsAreSameType branch below, because that
        ' branch reads the flag and nothing else in this method assigns it.
        SelectedSourceAndDestinationClinicIsSame()
        m_AllSourceAppointmentTypeList = Tormevo.Model.AppointmentModule.GetAllAppointmentTypes(SourceClinicID)
        CombineAppointmentTypes()
        ' Asset and hours-of-operation templates are loaded whatever the clinic types are.
        _AssetTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)(Tormevo.Model.AppointmentModule.GetAllAssetTemplatesList(SourceClinicID))
        _HoursOfOpeartionTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)(Tormevo.Model.AppointmentModule.GetAllClinicHoursTemplatesList(SourceClinicID))

        ' Number-based, resource-based and class templates are only offered when both clinics
        ' are the same type. Otherwise those lists stay empty, so checking those kinds adds no
        ' rows.
        If m_BothSelectedClinicsAreSameType Then
            _NumberBasedTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)(Tormevo.Model.AppointmentModule.GetAllNumberBasedAppointmentTemplates(SourceClinicID))
            _ResourceBasedTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)(Tormevo.Model.AppointmentModule.GetAllResourceBasedAppointmentTemplates(SourceClinicID))
            _ClassTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)(Tormevo.Model.AppointmentModule.GetAllNutritionEducationClassTemplatesList(SourceClinicID))
        Else
            _NumberBasedTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)()
            _ResourceBasedTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)()
            _ClassTemplates = New ObservableCollection(Of Model.AppointmentTemplateListItem)()
        End If

        m_AppointmentTemplateImports = AppointmentTemplateImport.GetAppointmentTemplateImport(SelectedSourceClinic.ID, SelectedDestinationClinic.ID)

        ' Only the names listed here are refreshed in the view. A new bound property set above
        ' must be added to this list.
        RaisePropertyChanged(New String() {"TemplatesVM", "IsHoursOfOperationChecked", "IsAssetChecked", "IsClassChecked", "IsNumberBasedChecked", "IsResourceBasedChecked", "IsCheckShowAll", "AppointmentSelectAllChecked", "AppointmentTypeVisiable", "IsCheckSelectAll"})
    End Sub

    ''' <summary>
    ''' Load clinic hours templates
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadHoursofOperationTemplateData()

        If IsHoursOfOperationChecked Then
            ' Existing hours-of-operation rows are cleared before reloading, so toggling Show
            ' All or re-checking the box never lists a template twice. ToList takes a snapshot
            ' first, because removing from m_TemplatesVM while enumerating it directly would
            ' throw.
            Dim templateRecords = (From _item In m_TemplatesVM
                                   Where _item.TemplateType = Tormevo.Model.AppointmentModule.TemplateType.HoursOfOperation.StringValue()
                                   Select _item).ToList()

            For Each item As ImportTemplateItems In templateRecords
                m_TemplatesVM.Remove(item)
            Next


            ' Update Records from Templates DB
            Dim sourceConvertedList As List(Of AppointmentModule.AppointmentTemplateListItem) = (From _RT In _HoursOfOpeartionTemplates Order By _RT.Name Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList()
            ' Sorting happens before filtering, and Where keeps that order, so both lists are
            ' by name. For example, 3 templates with 1 disabled give 3 rows under Show All and
            ' 2 otherwise.
            Dim filteredList As List(Of AppointmentModule.AppointmentTemplateListItem) = sourceConvertedList.Where(Function(_NB) _NB.IsEnabled).ToList()


            ' With Show All checked, disabled templates are listed too. Otherwise only enabled
            ' ones appear.
            If m_IsCheckShowAll Then
                For Each _NB As AppointmentModule.AppointmentTemplateListItem In sourceConvertedList
                    ' The tag passed here is the same StringValue the removal queries match
                    ' on. If the two differ, old rows are never cleared and duplicates build
                    ' up.
                    Dim newTemplateItemVM As ImportTemplateItems = New ImportTemplateItems(_NB, Tormevo.Model.AppointmentModule.TemplateType.HoursOfOperation.StringValue)
                    ' Every listed row reports its selection changes through
                    ' OnSelectionChanged.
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
            ' Unchecking removes only hours-of-operation rows. Rows of other template kinds
            ' stay in the list.
            Dim templateRecords = (From _item In m_TemplatesVM
                                  Where _item.TemplateType = Tormevo.Model.AppointmentModule.TemplateType.HoursOfOperation.StringValue()
                                  Select _item).ToList()

            For Each item As ImportTemplateItems In templateRecords
                m_TemplatesVM.Remove(item)
            Next
        End If

        ' This runs on both branches, so it always sees the list after this kind's rows were
        ' added or removed.
        LoadTemplatesData()
    End Sub
    ''' <summary>
    ''' Load asset based templates
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadAssetTemplateData()

        ' This follows the same clear-then-reload pattern as hours of operation, keyed on the
        ' AssetType tag.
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
            ' Show All is read from the field, so it must already be set before this method
            ' runs.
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

        ' This uses the same pattern keyed on the NumberBased tag. When the clinics differ in
        ' type, _NumberBasedTemplates is empty and checking this only clears rows.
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
            ' Only NumberBased rows are removed here, and the other kinds are left in place.
            Dim templateRecords = (From _item In m_TemplatesVM
                                  Where _item.TemplateType = Tormevo.Model.AppointmentModule.TemplateType.NumberBased.StringValue()
                                  Select _item).ToList()

            For Each item As ImportTemplateItems In templateRecords
                m_TemplatesVM.Remove(item)
            Next
        End If

        ' This is called after removal too, so dependent state follows the shrunken list.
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
        m_IsCheckSelectAll = m_TemplatesVM IsNot Nothing AndAlso m_TemplatesVM.Count > 0 AndAlso m_TemplatesVM.All(Function(_Item) _Item.Selected)
        RaisePropertyChanged("IsCheckSelectAll")
    End Sub

#End Region

End Class
