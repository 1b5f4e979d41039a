' Backs a report maintenance screen: it loads every server report, lets the user filter the list,
' and edits the selected report's names, description, notes, flags, type and categories before
' saving all reports at once. Selecting a report copies its values into backing fields without
' marking the page dirty, while later edits through the public setters set PageIsDirty and update
' mode. OnUpdate writes the edited fields, category links and report permissions back onto the
' selected Reports object. Only after that can SaveCommand run, which validates, saves the whole
' ReportList on a background task and reloads it. Changing the selection or clearing changes while
' in update mode asks the user before edits are discarded.
Imports Tormevo.Model
Imports Tormevo.Framework
Imports System.Collections.ObjectModel
Imports System.Windows.Input

''' <summary>
''' View model for the report maintenance page; ISavable lets the host call Save and the
''' parameterless Validate.
''' </summary>
Public Class ReportsMaintenance
    Inherits ViewModelBase
    Implements ISavable

#Region "Properties"
    ''' <summary>
    ''' Backing field for IsActiveFilter; OnSearch and OnClear read and reset it directly.
    ''' </summary>
    Private m_IsActiveFilter As Boolean

    ''' <summary>
    ''' Enabled when the selected report has a non-empty Name; ChangeSelectedReport sets the backing
    ''' field and raises the notification itself.
    ''' </summary>
    Public Property CanUpdateReport As Boolean
        Get
            Return m_CanUpdateReport
        End Get
        Set(ByVal value As Boolean)
            m_CanUpdateReport = value
            RaisePropertyChanged("CanUpdateReport")
        End Set
    End Property
    Private m_CanUpdateReport As Boolean

    ''' <summary>
    ''' ChangeSelectedReport and OnClearReportChanges also write the backing field directly, which
    ''' skips this notification.
    ''' </summary>
    Public Property PreviousSelectedReport As Reports
        Get
            Return m_PreviousSelectedReport
        End Get
        Set(ByVal value As Reports)
            m_PreviousSelectedReport = value
            RaisePropertyChanged("PreviousSelectedReport")
        End Set
    End Property
    Private m_PreviousSelectedReport As Reports

    ''' <summary>
    ''' True once any edit setter changes a value, and false again after a report is loaded or
    ''' OnUpdate applies the edits; it gates the Update, ClearReportChanges and Save commands.
    ''' </summary>
    Public Property IsInUpdateMode As Boolean
        Get
            Return m_IsInUpdateMode
        End Get
        Set(ByVal value As Boolean)
            m_IsInUpdateMode = value
            RaisePropertyChanged("IsInUpdateMode")
        End Set
    End Property
    Private m_IsInUpdateMode As Boolean

    ''' <summary>
    ''' Set while the background save runs, so the view can show a busy state.
    ''' </summary>
    Public Property IsPageLoading As Boolean
        Get
            Return m_IsPageLoading
        End Get
        Set(ByVal value As Boolean)
            m_IsPageLoading = value
            RaisePropertyChanged("IsPageLoading")
        End Set
    End Property
    Private m_IsPageLoading As Boolean = False

    ''' <summary>
    ''' This setter and the edit setters below only mark the page dirty and enter update mode when
    ''' the value really changes; re-setting the same value just raises the notification.
    ''' </summary>
    Public Property IsActive As Boolean
        Get
            Return m_IsActive
        End Get
        Set(ByVal value As Boolean)
            If (Not Value = m_IsActive) Then
                m_IsActive = Value
                PageIsDirty = True
                ' Writes the backing field, so no IsInUpdateMode notification is raised; the
                ' commands read the flag when they are next queried.
                m_IsInUpdateMode = True
            End If

            RaisePropertyChanged("IsActive")
        End Set
    End Property
    Private m_IsActive As Boolean

    Public Property IsOnReportServer As Boolean
        Get
            Return m_IsOnReportServer
        End Get
        Set(ByVal value As Boolean)
            If (Not Value = m_IsOnReportServer) Then
                m_IsOnReportServer = Value
                PageIsDirty = True
                m_IsInUpdateMode = True
            End If

            RaisePropertyChanged("IsOnReportServer")
        End Set
    End Property
    Private m_IsOnReportServer As Boolean

    ''' <summary>
    ''' Changing the name validates it at once, so a blank or whitespace-only entry shows an error
    ''' while typing.
    ''' </summary>
    Public Property ReportName As String
        Get
            Return m_ReportName
        End Get
        Set(ByVal value As String)
            If (Not Value = m_ReportName) Then
                m_ReportName = Value
                Validate("ReportName")
                PageIsDirty = True
                m_IsInUpdateMode = True
            End If

            RaisePropertyChanged("ReportName")
        End Set
    End Property
    Private m_ReportName As String
    ''' <summary>
    ''' Same pattern as ReportName, with the DisplayNameBlank error on blank input.
    ''' </summary>
    Public Property DisplayName As String
        Get
            Return m_DisplayName
        End Get
        Set(ByVal value As String)
            If (Not Value = m_DisplayName) Then
                m_DisplayName = Value
                Validate("DisplayName")
                PageIsDirty = True
                m_IsInUpdateMode = True
            End If

            RaisePropertyChanged("DisplayName")
        End Set
    End Property
    Private m_DisplayName As String

    Public Property ReportDescription As String
        Get
            Return m_ReportDescription
        End Get
        Set(ByVal value As String)
            If (Not Value = m_ReportDescription) Then
                m_ReportDescription = Value
                PageIsDirty = True
                m_IsInUpdateMode = True
            End If
            RaisePropertyChanged("ReportDescription")
        End Set
    End Property
    Private m_ReportDescription As String

    Public Property ReportNotes As String
        Get
            Return m_ReportNotes
        End Get
        Set(ByVal value As String)
            If (Not Value = m_ReportNotes) Then
                m_ReportNotes = Value
                PageIsDirty = True
                m_IsInUpdateMode = True
            End If

            RaisePropertyChanged("ReportNotes")
        End Set
    End Property
    Private m_ReportNotes As String

    ''' <summary>
    ''' The getter recreates the list when it is Nothing, so callers never receive Nothing even
    ''' after the setter was given Nothing.
    ''' </summary>
    Public Property ReportList As List(Of Reports)
        Get
            If (m_ReportList Is Nothing) Then
                m_ReportList = New List(Of Reports)
            End If
            Return m_ReportList
        End Get
        Set(ByVal value As List(Of Reports))
            m_ReportList = value
            RaisePropertyChanged("ReportList")
        End Set
    End Property
    Private m_ReportList As List(Of Reports) = New List(Of Reports)

    ''' <summary>
    ''' Edits the type of the selected report, as opposed to SelectedReportTypeFilter, which only
    ''' narrows the search.
    ''' </summary>
    Public Property SelectedReportType As ReportType
        Get
            Return m_SelectedReportType
        End Get
        Set(ByVal value As ReportType)
            ' Compares by reference, then by ID, so assigning a different ReportType object with
            ' the same ID is not treated as a change; a change to or from Nothing always counts.
            If (value IsNot m_SelectedReportType AndAlso (value Is Nothing OrElse m_SelectedReportType Is Nothing OrElse Not value.ID = m_SelectedReportType.ID)) Then
                m_SelectedReportType = value
                Validate("SelectedReportType")
                PageIsDirty = True
                m_IsInUpdateMode = True
            End If
            RaisePropertyChanged("SelectedReportType")
        End Set
    End Property
    Private m_SelectedReportType As ReportType

    Public Property IsUnassignedFilter As Boolean
        Get
            Return m_IsUnassignedFilter
        End Get
        Set(ByVal value As Boolean)
            m_IsUnassignedFilter = value
            RaisePropertyChanged("IsUnassignedFilter")
        End Set
    End Property
    Private m_IsUnassignedFilter As Boolean

    ''' <summary>
    ''' Assigning a new collection always marks the page dirty, with no equality check; edits inside
    ''' the collection are caught by the CollectionChanged handler added in ChangeSelectedReport.
    ''' </summary>
    Public Property SelectedCategories As ObservableCollection(Of Object)
        Get
            Return m_SelectedCategories
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_SelectedCategories = value
            Validate("SelectedCategories")
            PageIsDirty = True
            m_IsInUpdateMode = True
            RaisePropertyChanged("SelectedCategories")
        End Set
    End Property
    Private m_SelectedCategories As ObservableCollection(Of Object) = New ObservableCollection(Of Object)

    ''' <summary>
    ''' Categories still available to assign, meaning all categories minus those already on the
    ''' selected report, as built by ChangeSelectedReport.
    ''' </summary>
    Public Property Categories As ObservableCollection(Of Object)
        Get
            Return m_Categories
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_Categories = value
            RaisePropertyChanged("Categories")
        End Set
    End Property
    Private m_Categories As ObservableCollection(Of Object)

    ''' <summary>
    ''' Holds the same unassigned categories as Categories, but typed as ctReportCategory;
    ''' Initialize and ChangeSelectedReport write the backing field directly.
    ''' </summary>
    Public Property ctNavModules As List(Of ctReportCategory)
        Get
            Return m_ctNavModules
        End Get
        Set(ByVal value As List(Of ctReportCategory))
            m_ctNavModules = value
            RaisePropertyChanged("ctNavModules")
        End Set
    End Property
    Private m_ctNavModules As List(Of ctReportCategory) = New List(Of ctReportCategory)

    ''' <summary>
    ''' Case-insensitive substring filter on DisplayName, applied by OnSearch only when non-empty.
    ''' </summary>
    Public Property DisplayNameFilter As String
        Get
            Return m_DisplayNameFilter
        End Get
        Set(ByVal value As String)
            m_DisplayNameFilter = value
            RaisePropertyChanged("DisplayNameFilter")
        End Set
    End Property
    Private m_DisplayNameFilter As String

    ''' <summary>
    ''' Every assignment, even of the same report, records the old value and runs
    ''' OnSelectedReportChanged, which may prompt and revert the selection.
    ''' </summary>
    Public Property SelectedReport As Reports
        Get
            Return m_SelectedReport
        End Get
        Set(ByVal value As Reports)
            ' Save the last selected report.
            m_PreviousSelectedReport = m_SelectedReport

            m_SelectedReport = value
            RaisePropertyChanged("SelectedReport")
            OnSelectedReportChanged()
        End Set
    End Property
    Private m_SelectedReport As Reports

    ''' <summary>
    ''' The list shown in the grid; OnSearch and OnClear replace the backing field and raise this
    ''' notification themselves.
    ''' </summary>
    Public Property FilteredReportsList As List(Of Reports)
        Get
            Return m_FilteredReportsList
        End Get
        Set(ByVal value As List(Of Reports))
            m_FilteredReportsList = value
            RaisePropertyChanged("FilteredReportsList")
        End Set
    End Property
    Private m_FilteredReportsList As List(Of Reports) = New List(Of Reports)

    Public Property SelectedReportCategoryFilter As ctReportCategory
        Get
            Return m_SelectedReportCategoryFilter
        End Get
        Set(ByVal value As ctReportCategory)
            m_SelectedReportCategoryFilter = value
            RaisePropertyChanged("SelectedReportCategoryFilter")
        End Set
    End Property
    Private m_SelectedReportCategoryFilter As ctReportCategory

    ''' <summary>
    ''' All report categories, used as the source for the category filter.
    ''' </summary>
    Public Property ReportCategories As List(Of ctReportCategory)
        Get
            If (m_ReportCategories Is Nothing) Then
                m_ReportCategories = New List(Of ctReportCategory)
            End If

            Return m_ReportCategories
        End Get
        Set(ByVal value As List(Of ctReportCategory))
            m_ReportCategories = value
            RaisePropertyChanged("ReportCategories")
        End Set
    End Property
    Private m_ReportCategories As List(Of ctReportCategory) = New List(Of ctReportCategory)

    Public Property SelectedReportTypeFilter As ReportType
        Get
            Return m_SelectedReportTypeFilter
        End Get
        Set(ByVal value As ReportType)
            m_SelectedReportTypeFilter = value
            RaisePropertyChanged("SelectedReportTypeFilter")
        End Set
    End Property
    Private m_SelectedReportTypeFilter As ReportType

    ''' <summary>
    ''' All report types; ChangeSelectedReport looks up the selected report's type in this list by
    ''' ID.
    ''' </summary>
    Public Property ReportTypes As List(Of ReportType)
        Get
            If (m_ReportTypes Is Nothing) Then
                m_ReportTypes = New List(Of ReportType)
            End If

            Return m_ReportTypes
        End Get
        Set(ByVal value As List(Of ReportType))
            m_ReportTypes = value
            RaisePropertyChanged("ReportTypes")
        End Set
    End Property
    Private m_ReportTypes As List(Of ReportType) = New List(Of ReportType)

    Public Property IsActiveFilter As Boolean
        Get
            Return m_IsActiveFilter
        End Get
        Set(ByVal value As Boolean)
            m_IsActiveFilter = value
            RaisePropertyChanged("IsActiveFilter")
        End Set
    End Property

    ''' <summary>
    ''' Cache of server reports shared by all instances; GetReportsList refreshes it with a copy of
    ''' the current ReportList.
    ''' </summary>
    Private Shared m_Reports As List(Of Model.Reports)
    Shared ReadOnly Property Reports As List(Of Model.Reports)
        Get
            ' Reloads from the server when the cache is Nothing or empty, so an empty result is
            ' fetched again on the next read.
            If (m_Reports Is Nothing OrElse m_Reports.Count = 0) Then
                m_Reports = Model.Reports.GetAllServerReports()
            End If
            Return m_Reports
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Initialize loads lookups and reports and selects the first report before the constructor
    ''' returns.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' Looks a report up by the string value of the enum member and returns 0, not Nothing, when no
    ''' report matches.
    ''' </summary>
    Public Shared Function GetReportId(ByVal reportName As Model.Reports.ReportName) As Integer?
        Dim rpt = Model.Reports.GetReportByName(reportName.StringValue)
        Return If((rpt Is Nothing), 0, rpt.ID)
    End Function


    ' This is a little goofy but it works in the scenario
    ' Nothing is selected in kendo grid
    Public Function Save() As Boolean Implements ISavable.Save
        ' Persists m_ReportList, which holds the same Reports objects that OnUpdate edited through
        ' SelectedReport, then reloads from the server, which resets the grid and reselects the
        ' first report; the save result is returned as is.
        For Each rt In m_FilteredReportsList
            For Each report In m_ReportList
                If report.Name = rt.Name Then
                    report = rt
                End If
            Next
        Next

        Dim Result As Boolean = Model.Reports.AddOrUpdateReports(m_ReportList)
        GetReportsList()
        Return Result
    End Function

    ''' <summary>
    ''' Clears and rechecks the errors for one property only, then returns the base IsValid, so
    ''' errors still recorded on other properties also make this return False.
    ''' </summary>
    Public Overloads Function Validate(propertyName As String) As Boolean
        ClearValidationErrors(propertyName)
        Dim Errors = 0

        ' A display name counts as blank when it is Nothing or empty after Trim; for example, "
        ' " trims to length 0 and fails.
        If (String.Equals(propertyName, "DisplayName")) Then
            If (m_DisplayName Is Nothing) Then
                AddValidationError("DisplayName", StringTable.Reports.ValidationErrorMessages.DisplayNameBlank, MessageType.Erratum)
                Errors = Errors + 1
                RaisePropertyChanged("DisplayName")
            Else
                If (Trim(m_DisplayName).Length < 1) Then
                    AddValidationError("DisplayName", StringTable.Reports.ValidationErrorMessages.DisplayNameBlank, MessageType.Erratum)
                    Errors = Errors + 1
                    RaisePropertyChanged("DisplayName")
                End If
            End If
        End If

        If (String.Equals(propertyName, "ReportName")) Then
            If (m_ReportName Is Nothing) Then
                AddValidationError("ReportName", StringTable.Reports.ValidationErrorMessages.NameBlank, MessageType.Erratum)
                Errors = Errors + 1
                RaisePropertyChanged("ReportName")
            Else
                If (Trim(m_ReportName).Length < 1) Then
                    AddValidationError("ReportName", StringTable.Reports.ValidationErrorMessages.NameBlank, MessageType.Erratum)
                    Errors = Errors + 1
                    RaisePropertyChanged("ReportName")
                End If
            End If
        End If

        ' At least one category must be assigned.
        If (String.Equals(propertyName, "SelectedCategories")) Then
            If (m_SelectedCategories.Count <= 0) Then
                AddValidationError("SelectedCategories", StringTable.Reports.ValidationErrorMessages.NoReportCategories, MessageType.Erratum)
                Errors = Errors + 1
                RaisePropertyChanged("SelectedCategories")
            End If
        End If

        If (String.Equals(propertyName, "SelectedReportType")) Then
            If (m_SelectedReportType Is Nothing) Then
                AddValidationError("SelectedReportType", StringTable.Reports.ValidationErrorMessages.NoReportTypeSelected, MessageType.Erratum)
                Errors = Errors + 1
                RaisePropertyChanged("SelectedReportType")
            End If
        End If

        Return IsValid
    End Function

    ''' <summary>
    ''' Clears every error and runs the checks only while in update mode. SaveCommand runs only
    ''' outside update mode, so on the save path this returns IsValid with no field checks.
    ''' </summary>
    Public Overloads Function Validate() As Boolean Implements ISavable.Validate
        ClearAllValidationErrors()

        Dim Errors = 0

        If (IsInUpdateMode) Then
            If (m_DisplayName Is Nothing) Then
                AddValidationError("DisplayName", StringTable.Reports.ValidationErrorMessages.DisplayNameBlank, MessageType.Erratum)
                Errors = Errors + 1
                RaisePropertyChanged("DisplayName")
            Else
                If (Trim(m_DisplayName).Length < 1) Then
                    AddValidationError("DisplayName", StringTable.Reports.ValidationErrorMessages.DisplayNameBlank, MessageType.Erratum)
                    Errors = Errors + 1
                    RaisePropertyChanged("DisplayName")
                End If
            End If

            If (m_ReportName Is Nothing) Then
                AddValidationError("ReportName", StringTable.Reports.ValidationErrorMessages.NameBlank, MessageType.Erratum)
                Errors = Errors + 1
                RaisePropertyChanged("ReportName")
            Else
                If (Trim(m_ReportName).Length < 1) Then
                    AddValidationError("ReportName", StringTable.Reports.ValidationErrorMessages.NameBlank, MessageType.Erratum)
                    Errors = Errors + 1
                    RaisePropertyChanged("ReportName")
                End If
            End If

            If (m_SelectedCategories.Count <= 0) Then
                AddValidationError("SelectedCategories", StringTable.Reports.ValidationErrorMessages.NoReportCategories, MessageType.Erratum)
                Errors = Errors + 1
                RaisePropertyChanged("SelectedCategories")
            End If

            If (m_SelectedReportType Is Nothing) Then
                AddValidationError("SelectedReportType", StringTable.Reports.ValidationErrorMessages.NoReportTypeSelected, MessageType.Erratum)
                Errors = Errors + 1
                RaisePropertyChanged("SelectedReportType")
            End If
        End If
        Return IsValid
    End Function

#Region "Methods"

    ''' <summary>
    ''' Lookups are loaded before GetReportsList, because selecting the first report runs
    ''' ChangeSelectedReport, which matches the report type against m_ReportTypes.
    ''' </summary>
    Private Sub Initialize()
        ' HelpLink comes from the base class and points the page at its help entry.
        HelpLink = Help.Report_Maintenance

        m_ctNavModules = ctReportCategory.GetAllctReportCategory()

        ReportCategories = ctReportCategory.GetAllctReportCategory()
        ReportTypes = Model.Reports.GetAllReportTypes()

        GetReportsList()
    End Sub

    ''' <summary>
    ''' Attached to each newly loaded SelectedCategories collection, so adding or removing a
    ''' category marks the page dirty and enters update mode.
    ''' </summary>
    Private Sub OnSelectedReportCategoriesCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        PageIsDirty = True
        m_IsInUpdateMode = True
    End Sub

    ''' <summary>
    ''' IsPageLoading is set on the calling thread before the save is handed to
    ''' StartAsynchronousTasks; OnThreadedSave clears it.
    ''' </summary>
    Private Sub OnSave(ByVal Param As Object)
        IsPageLoading = True
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {
            New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSave, Nothing)
        })
    End Sub

    ''' <summary>
    ''' Does nothing unless the page is dirty, and a failed Validate publishes no message.
    ''' IsPageLoading is reset at the end whichever branch ran.
    ''' </summary>
    Private Sub OnThreadedSave(ByVal value As Object)
        If (PageIsDirty) Then
            If (Validate()) Then
                If (Save()) Then
                    PageIsDirty = False
                    EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(New Events.StatusMessageEventArgs("Reports were saved successfully.", Events.StatusMessageTypeEnum.Informational))
                    ' Save has already reloaded ReportList, so the filters are cleared and the
                    ' grid is pointed at the fresh list; PageIsDirty is cleared only on success.
                    OnClear(value)
                    FilteredReportsList = ReportList
                Else
                    ' A failed save keeps PageIsDirty set, so SaveCommand stays available for a
                    ' retry.
                    EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(New Events.StatusMessageEventArgs("There was a problem saving the reports. Not all reports were saved.", Events.StatusMessageTypeEnum.Informational))
                End If


            End If
        End If
        IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Clears errors and asks the navigation service to go back, with no payload; unsaved edits are
    ''' not checked here.
    ''' </summary>
    Private Sub OnCancel(ByVal Param As Object)
        Me.ClearAllValidationErrors()
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Outside update mode the new report is loaded at once; in update mode the user confirms
    ''' first, because loading overwrites the unapplied field edits.
    ''' </summary>
    Private Sub OnSelectedReportChanged()
        If (IsInUpdateMode) Then
            ShowMessageBox("Are you sure you want to clear changes to the selected report settings", "Clear Report Changes",
                    MessageBoxButton.YesNo, MessageBoxImage.Question,
                    Sub(Args As MessageBoxButtonPressedEventArgs)
                        If (Args.Result = MessageBoxResult.Yes) Then
                            ChangeSelectedReport()
                            ClearAllValidationErrors()
                        Else
                            ' On No, the field is restored without going through the setter, so no
                            ' further prompt fires, and the grid rebinds to show the old selection
                            ' again.
                            m_SelectedReport = m_PreviousSelectedReport
                            RaisePropertyChanged("FilteredReportsList")
                        End If
                    End Sub, True)
        Else
            ChangeSelectedReport()

        End If
    End Sub

    ''' <summary>
    ''' Copies the selected report into the backing fields rather than the public setters, so
    ''' loading never marks the page dirty or enters update mode.
    ''' </summary>
    Private Sub ChangeSelectedReport()
        If (SelectedReport IsNot Nothing) Then
            If (SelectedReport.Name IsNot Nothing AndAlso SelectedReport.Name.Length > 0) Then
                m_CanUpdateReport = True
                RaisePropertyChanged("CanUpdateReport")
            Else
                m_CanUpdateReport = False
                RaisePropertyChanged("CanUpdateReport")

                m_IsInUpdateMode = False
                m_SelectedReport.IsActive = False
                RaisePropertyChanged("IsInUpdateMode")
            End If
            m_ctNavModules = New List(Of ctReportCategory)
            Dim ctNav = ctReportCategory.GetAllctReportCategory()

            m_ReportName = m_SelectedReport.Name
            m_ReportNotes = m_SelectedReport.ReportNotes
            m_DisplayName = m_SelectedReport.DisplayName
            m_ReportDescription = m_SelectedReport.Description
            m_IsActive = m_SelectedReport.IsActive
            m_IsOnReportServer = m_SelectedReport.IsOnReportServer

            ' Gathers every category linked through the report's ReportsToctNavModule entries;
            ' these become SelectedCategories.
            Dim SelectedCat = New List(Of ctReportCategory)
            For Each rtnav In SelectedReport.ReportsToctNavModule
                For Each nav In rtnav.ctNavModules
                    SelectedCat.Add(nav)
                Next
            Next

            m_Categories = New ObservableCollection(Of Object)
            ' Only categories whose ID is not already selected are offered; for example, with
            ' categories 1, 2 and 3 and a report linked to 2, Categories gets 1 and 3 and
            ' SelectedCategories gets 2.
            For Each nav In ctNav
                If (SelectedCat.Where(Function(_m As Model.ctReportCategory) _m.ID = nav.ID).Count <= 0) Then
                    m_ctNavModules.Add(nav)
                    m_Categories.Add(nav)
                End If
            Next

            RaisePropertyChanged("Categories")
            m_SelectedCategories = New ObservableCollection(Of Object)(SelectedCat)

            ' Matches the report's ReportTypeID by ID; when nothing matches, m_SelectedReportType
            ' keeps its previous value.
            For Each rp In m_ReportTypes
                If (rp.ID = m_SelectedReport.ReportTypeID) Then
                    m_SelectedReportType = rp
                    RaisePropertyChanged("SelectedReportType")
                End If
            Next

            RaisePropertyChanged("SelectedReportType", "SelectedCategories", "ReportName", "ReportNotes", "DisplayName",
                                 "ReportDescription", "IsActive", "IsOnReportServer", "Categories")
        Else
            m_CanUpdateReport = False
            RaisePropertyChanged("CanUpdateReport")
        End If

        ' Runs in both branches, so any fresh load leaves update mode off.
        m_IsInUpdateMode = False
        RaisePropertyChanged("IsInUpdateMode")

        ' The handler is attached to whatever collection m_SelectedCategories holds now, which is
        ' a new one whenever a report was loaded.
        AddHandler m_SelectedCategories.CollectionChanged, AddressOf OnSelectedReportCategoriesCollectionChanged
    End Sub


    ''' <summary>
    ''' Each search starts again from the full ReportList, so filters never build on the previous
    ''' result.
    ''' </summary>
    Private Sub OnSearch(ByVal Param As Object)
        m_FilteredReportsList = m_ReportList

        ' The unassigned filter works alone and skips the others: it keeps reports with a Name,
        ' IsActive False, ID 0 and no DisplayName.
        If (m_IsUnassignedFilter) Then
            m_FilteredReportsList = (From _rpt As Reports In m_FilteredReportsList
                                     Where _rpt.Name IsNot Nothing And _rpt.IsActive = False And _rpt.ID = 0 And (_rpt.DisplayName Is Nothing)).ToList()
        Else
            If (m_IsActiveFilter) Then
                m_FilteredReportsList = (From _rpt As Reports In m_FilteredReportsList
                                         Where _rpt.IsActive).ToList()
            End If

            If (m_SelectedReportTypeFilter IsNot Nothing) Then
                m_FilteredReportsList = (From _rpt As Reports In m_FilteredReportsList
                                         Where _rpt.ReportTypeID = m_SelectedReportTypeFilter.ID).ToList()
            End If

            ' Both sides are lower-cased, so "lab" matches "Lab Results"; reports without a
            ' DisplayName are dropped.
            If (m_DisplayNameFilter IsNot Nothing AndAlso m_DisplayNameFilter.Length > 0) Then
                m_FilteredReportsList = (From _rpt As Reports In m_FilteredReportsList
                                         Where _rpt.DisplayName IsNot Nothing AndAlso _rpt.DisplayName.ToLower().Contains(m_DisplayNameFilter.ToLower())).ToList()
            End If

            ' Keeps reports linked to the chosen category through any of their
            ' ReportsToctNavModule entries.
            If (m_SelectedReportCategoryFilter IsNot Nothing) Then
                m_FilteredReportsList = (From _rpt As Reports In m_FilteredReportsList
                                         Where _rpt.ReportsToctNavModule.Any(
                                             Function(o As ReportsToctNavModule) o.ctNavModuleID = m_SelectedReportCategoryFilter.ID)).ToList()
            End If
        End If

        RaisePropertyChanged("FilteredReportsList")
        ' Selecting the first match goes through the SelectedReport setter and may prompt about
        ' unapplied edits; when nothing matches, the previous selection stays.
        If (FilteredReportsList.Any()) Then
            SelectedReport = FilteredReportsList.First()
        End If
    End Sub

    ''' <summary>
    ''' Resets every filter through its backing field and shows the full ReportList again; the
    ''' selected report is not changed.
    ''' </summary>
    Private Sub OnClear(ByVal Param As Object)
        m_FilteredReportsList = ReportList

        m_IsActiveFilter = False
        m_SelectedReportTypeFilter = Nothing
        m_DisplayNameFilter = Nothing
        m_SelectedReportCategoryFilter = Nothing
        m_IsUnassignedFilter = False

        RaisePropertyChanged("FilteredReportsList", "IsActiveFilter", "IsUnassignedFilter",
                             "SelectedReportTypeFilter", "DisplayNameFilter", "SelectedReportCategoryFilter")
    End Sub

    ''' <summary>
    ''' Only acts in update mode, and only on Yes; the edits sit in the backing fields and were
    ''' never written to the report, so reloading discards them.
    ''' </summary>
    Private Sub OnClearReportChanges(ByVal Param As Object)
        If (IsInUpdateMode) Then
            ShowMessageBox("Are you sure you want to clear changes to the selected report settings", "Clear Report Changes",
                               MessageBoxButton.YesNo, MessageBoxImage.Question,
                               Sub(Args As MessageBoxButtonPressedEventArgs)
                                   If (Args.Result = MessageBoxResult.Yes) Then
                                       ClearAllValidationErrors()
                                       ' The previous report is cleared and the selected report's
                                       ' values are reloaded without asking again.
                                       m_PreviousSelectedReport = Nothing
                                       ChangeSelectedReport()
                                   End If

                               End Sub, True)
        End If

    End Sub


    ''' <summary>
    ''' Applies the edits to the selected Reports object in memory only; nothing is persisted until
    ''' Save. PageIsDirty stays set, and update mode is turned off, which makes SaveCommand
    ''' executable.
    ''' </summary>
    Private Sub OnUpdate(ByVal Param As Object)
        If (Validate()) Then
            m_IsInUpdateMode = False
            RaisePropertyChanged("IsInUpdateMode")

            m_SelectedReport.IsActive = m_IsActive
            m_SelectedReport.IsOnReportServer = m_IsOnReportServer
            m_SelectedReport.DisplayName = m_DisplayName
            m_SelectedReport.Name = m_ReportName
            m_SelectedReport.Description = m_ReportDescription
            m_SelectedReport.ReportNotes = m_ReportNotes

            ' SelectedCategories is typed as Object for the view, so each entry is cast back to
            ' ctReportCategory.
            Dim lst As List(Of ctReportCategory) = New List(Of ctReportCategory)
            For Each rp In m_SelectedCategories
                lst.Add(CType(rp, ctReportCategory))
            Next

            Dim ReportsToctNavModuleList As List(Of ReportsToctNavModule) = New List(Of ReportsToctNavModule)
            Dim ReportsToAppPermissionsList As List(Of ReportsToAppPermission) = New List(Of ReportsToAppPermission)
            For Each ctRep In lst
                ' The category ID is cast to ReportCategoryToNavModule, and that member's
                ' description text is parsed as the navigation module code used by app
                ' permissions.
                Dim AppPermissionModuleCode = CInt(Model.Enums.GetDescription(CType(ctRep.ID, Model.Enums.ReportCategoryToNavModule)))
                Dim Mdl As New ReportsToctNavModule
                Dim AppPerm As New ReportsToAppPermission

                ' Keeps the ID of an existing link for this category, so the save updates it; a
                ' newly chosen category gets the default ID.
                Dim ID = (From _r2 In m_SelectedReport.ReportsToctNavModule
                          Where _r2.ctNavModuleID = ctRep.ID
                          Select _r2ID = _r2.ID).FirstOrDefault()

                Mdl.ID = ID
                Mdl.ctNavModuleID = ctRep.ID
                Mdl.ReportsID = m_SelectedReport.ID

                Mdl.ctNavModules.Add(ctRep)
                ReportsToctNavModuleList.Add(Mdl)

                'GRABS APPPERMISSION FOR REPORT
                Dim AppPerms As New AppPermission
                ' Finds an existing permission for this module code; when several match, the last
                ' one found wins, and with no match AppPerm and AppPerms stay the new objects.
                For Each appp In m_SelectedReport.ReportsToAppPermission
                    For Each apm In appp.AppPermissions
                        If (apm.ctNavModuleID = AppPermissionModuleCode) Then
                            AppPerm = appp
                            AppPerms = apm
                        End If
                    Next
                Next

                'CREATE AN APPPERMISSION FOR REPORT IF NOT ONE ALREADY
                If (AppPerms.AppPermissionCode <= 0) Then
                    AppPerms.ID = 0
                    AppPerms.Description = m_SelectedReport.DisplayName
                    AppPerms.ctNavModuleID = AppPermissionModuleCode
                    AppPerms.AppPermissionTypeID = 5 '5 is for reports
                    Dim Perms = DataServicesFactory.GetSecurityDataservice().GetAllAppPermissionsAndSystemTasks()
                    ' Each category gets its own block of permission codes. Base = (module code ×
                    ' 10 + 6) × 1000. For module code 3 that is 36000, and the search covers 36000
                    ' to 36998. The lower bound is inclusive and the upper bound exclusive, so
                    ' 36000 is found and 36999 is not.
                    Dim pr = (From _apperm In Perms
                              Where _apperm.AppPermissionCode >= ((Int(AppPermissionModuleCode) * 10) + 6) * 1000 And
                                  _apperm.AppPermissionCode < (((Int(AppPermissionModuleCode) * 10) + 6) * 1000) + 999
                              Order By _apperm.AppPermissionCode
                              Select _apperm.AppPermissionCode).LastOrDefault()

                    ' Takes the next free code in the block; for example, if the highest code in
                    ' the 36000 block is 36004, the new permission gets 36005.
                    If (pr > 0) Then
                        ' One was found
                        AppPerms.AppPermissionCode = pr + 1
                    Else
                        ' No permissions were found
                        AppPerms.AppPermissionCode = ((Int(AppPermissionModuleCode) * 10) + 6) * 1000
                    End If
                End If

                ' AppPermissionID takes AppPerms.ID, which is 0 for a newly created permission,
                ' and the link's permission list is replaced by that single entry.
                AppPerm.AppPermissionID = AppPerms.ID
                AppPerm.ReportsID = m_SelectedReport.ID
                AppPerm.AppPermissions = New List(Of AppPermission)
                AppPerm.AppPermissions.Add(AppPerms)
                ReportsToAppPermissionsList.Add(AppPerm)

            Next
            ' The rebuilt lists replace the report's collections wholesale, so a category that was
            ' deselected loses both its module link and its permission link.
            m_SelectedReport.ReportsToctNavModule = ReportsToctNavModuleList
            m_SelectedReport.ReportsToAppPermission = ReportsToAppPermissionsList


            m_SelectedReport.ReportTypeID = m_SelectedReportType.ID
            m_SelectedReport.ReportType = m_SelectedReportType
            m_SelectedReport.IsActive = m_IsActive
            m_SelectedReport.IsOnReportServer = m_IsOnReportServer

            ' Notifies the grid so the edited values show in the list.
            RaisePropertyChanged("FilteredReportsList")
        End If

    End Sub

    ''' <summary>
    ''' Reloads reports from the server, refreshes the shared Reports cache with a separate list of
    ''' the same items, shows the full list and selects the first report, which may prompt if edits
    ''' are unapplied.
    ''' </summary>
    Private Sub GetReportsList()
        ReportList = Model.Reports.GetAllServerReports()

        m_Reports = New List(Of Reports)((From _R In ReportList Select _R).ToList())

        FilteredReportsList = ReportList
        If (FilteredReportsList.Any()) Then
            SelectedReport = FilteredReportsList.FirstOrDefault()
        End If
    End Sub
#End Region

#Region "Commands"

    ''' <summary>
    ''' A new RelayCommand is built on each read. Save is allowed only when something changed and
    ''' all edits were applied through Update.
    ''' </summary>
    Public ReadOnly Property SaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(a) PageIsDirty AndAlso Not IsInUpdateMode)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property SearchCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property ClearCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property

    Public ReadOnly Property UpdateCommand() As ICommand
        Get
            ' Update and ClearReportChanges are available only while unapplied edits exist.
            Return New RelayCommand(AddressOf OnUpdate, Function(a) IsInUpdateMode)
        End Get
    End Property

    Public ReadOnly Property ClearReportChangesCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearReportChanges, Function(a) IsInUpdateMode)
        End Get
    End Property

#End Region
End Class
