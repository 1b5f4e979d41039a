' Serves the reports main menu. On construction it loads the active reports and marks each one the
' user may run, by matching the report's permission links against the user's permissions of type
' 5. It then loads the report categories and picks a starting category. Setting SelectedCategory
' refilters the visible reports and clears SelectedReport, while assigning a report opens it
' through ReportViewerControl. IsSwitchingReportCategory is raised by the filter and cleared by
' the next SelectedReport assignment, so a category change does not open a report.
Imports System.Collections.ObjectModel
Imports System.Windows.Forms.Integration
Imports Tormevo.Model
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class ReportsMainMenu
    Inherits ViewModelBase

#Region " Private Members "

    Dim m_Viewer As WindowsFormsHost
    Dim m_ParamPanel As WrapPanel
    Private m_ReportsList As New List(Of Reports)
    Private m_FilteredReportsList As New List(Of Reports)
    Private m_SelectedReport As Reports
    Private m_GroupedReportsList As ListCollectionView
    Private m_ReportsURI As Uri
    Private m_AppPermissionCodeList As ObservableCollection(Of AppPermission)
    Private m_Categories As New List(Of ctReportCategory)
    Private m_SelectedCategory As Model.ctReportCategory
    ''' <summary>
    ''' Category ID that getReportList tries to select first. A value of zero or less means the
    ''' first category is used.
    ''' </summary>
    Private m_ctNavModuleID As Integer
    Private m_ReportHeight As Integer
    Private m_ReportingURL As String
    ''' <summary>
    ''' Raised by FilterReportList. While it is set, the next SelectedReport assignment only clears
    ''' it and opens nothing.
    ''' </summary>
    Private m_IsSwitchingReportCategory As Boolean

#End Region

#Region " Constructor Overloads "
    ''' <summary>
    ''' The ID must be stored before Initialize runs, because getReportList reads it to choose the
    ''' starting category.
    ''' </summary>
    Public Sub New(_ctNavModuleID As Integer)
        m_ctNavModuleID = _ctNavModuleID
        Initialize()
    End Sub
    Public Sub New()
        ' Without an argument the starting category ID is 3. If no category has that ID, the first
        ' category is chosen.
        m_ctNavModuleID = 3
        Initialize()
    End Sub

#End Region

#Region " Commands "
    ''' <summary>
    ''' Each Get builds a new RelayCommand. Opening a report is driven by the SelectedReport setter,
    ''' not by this command's handler.
    ''' </summary>
    Public ReadOnly Property SelectReportCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSelectedReportChanged)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Double-clicking opens the selected report again even when the selection has not changed,
    ''' which the SelectedReport setter alone cannot do.
    ''' </summary>
    Public ReadOnly Property ReportsDoubleClickCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf ReportsDoubleClick)
        End Get
    End Property

#End Region

#Region " Full Properties "

    Public Property ReportingURL As String
        Get
            Return m_ReportingURL
        End Get
        Set(value As String)
            m_ReportingURL = value
            Me.RaisePropertyChanged("ReportingURL")
        End Set
    End Property

    ''' <summary>
    ''' No change notification is raised here. Initialize writes the field directly.
    ''' </summary>
    Public Property ReportHeight As Integer
        Get
            Return m_ReportHeight
        End Get
        Set(value As Integer)
            m_ReportHeight = value
        End Set
    End Property

    Public Property ctNavModuleID As Integer
        Get
            Return m_ctNavModuleID
        End Get
        Set(value As Integer)
            m_ctNavModuleID = value
            Me.RaisePropertyChanged("ctNavModuleID")
        End Set
    End Property

    Public Property SelectedCategory As ctReportCategory
        Get
            Return m_SelectedCategory
        End Get
        Set(value As ctReportCategory)
            ' Order matters: the filter below reads this new category's ID, so the value must not
            ' be Nothing.
            m_SelectedCategory = value
            Me.RaisePropertyChanged("SelectedCategory")
            Me.FilterReportList()
            AutoLogOffHelper.ResetLogoffTimer()
            ' Because FilterReportList has just raised IsSwitchingReportCategory, this Nothing
            ' assignment takes the setter's Else branch and resets the flag without opening
            ' anything.
            Me.SelectedReport = Nothing
        End Set
    End Property

    Public Property Categories As List(Of ctReportCategory)
        Get
            Return m_Categories
        End Get
        Set(value As List(Of ctReportCategory))
            m_Categories = value
            Me.RaisePropertyChanged("Categories")
        End Set
    End Property

    Public Property FilteredReportsList As List(Of Reports)
        Get
            Return m_FilteredReportsList
        End Get
        Set(value As List(Of Reports))
            m_FilteredReportsList = value
            Me.RaisePropertyChanged("FilteredReportsList")
        End Set
    End Property

    Public Property AppPermissionCodeList As ObservableCollection(Of AppPermission)
        Get
            Return m_AppPermissionCodeList
        End Get
        Set(value As ObservableCollection(Of AppPermission))
            m_AppPermissionCodeList = value
            RaisePropertyChanged("AppPermissionCodeList")
        End Set
    End Property

    Public Property ReportsURI As Uri
        Get
            Return m_ReportsURI
        End Get
        Set(value As Uri)
            m_ReportsURI = value
            Me.RaisePropertyChanged("ReportsURI")
        End Set
    End Property

    Public Property ParamPanel As WrapPanel
        Get
            Return m_ParamPanel
        End Get
        Set(value As WrapPanel)
            m_ParamPanel = value
            Me.RaisePropertyChanged("ParamPanel")
        End Set
    End Property

    Public Property GroupedReportsList As ListCollectionView
        Get
            Return m_GroupedReportsList
        End Get
        Set(ByVal value As ListCollectionView)
            m_GroupedReportsList = value
            Me.RaisePropertyChanged("GroupedReportsList")
        End Set
    End Property

    Public Property SelectedReport As Reports
        Get
            Return m_SelectedReport
        End Get
        Set(ByVal value As Reports)
            m_SelectedReport = value
            Me.RaisePropertyChanged("SelectedReport")

            ' Example: when a report is picked with the flag clear, a report window opens and the
            ' logoff timer restarts. If the flag is set, or the value is Nothing, the assignment
            ' only clears the flag.
            If Not m_SelectedReport Is Nothing AndAlso Not IsSwitchingReportCategory Then
                LoadReport()
                AutoLogOffHelper.ResetLogoffTimer()
            Else
                IsSwitchingReportCategory = False
            End If
        End Set
    End Property

    Public Property ReportsList As List(Of Reports)
        Get
            Return m_ReportsList
        End Get
        Set(ByVal value As List(Of Reports))
            m_ReportsList = value
            Me.RaisePropertyChanged("ReportsList")
        End Set
    End Property

    Public Property IsSwitchingReportCategory As Boolean
        Get
            Return m_IsSwitchingReportCategory
        End Get
        Set(value As Boolean)
            m_IsSwitchingReportCategory = value
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' getReportList sets SelectedCategory, which runs FilterReportList, so the filtered list is
    ''' ready when construction ends.
    ''' </summary>
    Private Sub Initialize()
        getReportList()

        Me.HelpLink = Help.Reports_Main_Menu
        m_ReportHeight = 640
    End Sub

    Private Sub ShowReportsWindow()
        Dim rpt As New ReportParameters
        ' The viewer receives two parameters: the selected report's ID and the ID of the user's
        ' selected state agency.
        rpt.Add("pReportID", Me.m_SelectedReport.ID.ToString)
        rpt.Add("pStateID", AppUser.SelectedStateAgency.ID.ToString)
        Dim rpt2 = New ReportViewerControl(rpt.ReportParameterList, String.Empty)
        rpt2.OpenIEWindow()
    End Sub

    Public Overrides Sub Unload()
        MyBase.Unload()
    End Sub

    Private Sub getReportList()
        Dim AppPermissionCodeList As List(Of AppPermission)

        ' Any exception here is swallowed. Permission marking stops where it failed, and category
        ' selection below still runs on whatever was loaded.
        Try

            ' Only the user's permissions of type 5 are matched against report permissions.
            AppPermissionCodeList = (From _appPermItem As AppPermission In Model.AppUser.AppUserPermissions
                                     Where _appPermItem.AppPermissionTypeID = 5
                                     Select _appPermItem).ToList

            ' Inactive reports are dropped before permissions are matched, so they never reach the
            ' filtered list.
            Me.ReportsList = Reports.GetAllReports.Where(Function(o) o.IsActive).ToList
            Me.Categories = ctReportCategory.GetAllctReportCategory

            ''set report properties
            For Each rptRptItem As Reports In ReportsList
                ' A report needs only one matching permission link. HasPermission is only ever set
                ' to True here, never back to False.
                For Each rptAppItem As ReportsToAppPermission In rptRptItem.ReportsToAppPermission
                    For Each appPermItem As Model.AppPermission In AppPermissionCodeList
                        ' Exit For leaves only the innermost loop. The next permission link of the
                        ' same report is still checked.
                        If rptAppItem.AppPermissionID = appPermItem.ID Then rptRptItem.HasPermission = True : Exit For
                    Next
                Next
            Next

        Catch ex As Exception

        End Try

        ' Example: with m_ctNavModuleID 3 and category IDs 1, 2 and 3, the category with ID 3 is
        ' chosen. With IDs 1 and 2, category 1 is chosen. With no categories, nothing is selected
        ' and the filtered list stays empty.
        If m_Categories.Count > 0 Then
            If m_ctNavModuleID > 0 Then
                Dim firstCategory = m_Categories.Where(Function(_c) _c.ID = m_ctNavModuleID).FirstOrDefault
                If firstCategory IsNot Nothing Then
                    Me.SelectedCategory = firstCategory
                Else
                    Me.SelectedCategory = m_Categories.First
                End If
            Else
                Me.SelectedCategory = m_Categories.First
            End If

        End If


    End Sub


    Private Sub OnSelectedReportChanged(param As Object)

    End Sub


    ''' <summary>
    ''' With nothing selected, a double-click is ignored.
    ''' </summary>
    Private Sub ReportsDoubleClick(ByVal e As Object)
        If Me.m_SelectedReport Is Nothing Then Return
        Me.ShowReportsWindow()
    End Sub

    Private Sub FilterReportList()
        ' A report is kept only when it is permitted and one of its module links matches the
        ' selected category's ID. The field is replaced directly, so the notification is raised by
        ' hand below.
        Me.m_FilteredReportsList = m_ReportsList.Where(Function(_Report) _Report.HasPermission And
                                                           _Report.ReportsToctNavModule.Any(Function(o) o.ctNavModuleID = m_SelectedCategory.ID)).ToList
        ' Set after filtering so that any report selection pushed while the list refreshes is
        ' absorbed without opening a report.
        IsSwitchingReportCategory = True
        Me.RaisePropertyChanged("FilteredReportsList")
    End Sub

    Private Sub LoadReport()
        Me.ShowReportsWindow()
    End Sub

    Private Sub GetAllWorkLocationsForUser()
        Dim UserClinic As New List(Of Model.Clinic)
        Dim UserLocalAgency As New List(Of LocalAgency)
        Dim UserStateAgency As New List(Of Model.StateAgency)
        Dim UserClinicID As New List(Of Integer)
        Dim UserAgencyID As New List(Of Integer)
        Dim UserStateAgencyID As New List(Of Integer)

        AppUser.GetWorkLocationListsForUser(AppUser.LoggedInUser.ID, UserClinic, UserLocalAgency, UserStateAgency,
                                            True, UserStateAgencyID, UserAgencyID, UserClinicID)
    End Sub

    ''' <summary>
    ''' The parameter is ignored. Navigation back is requested by publishing the event with no
    ''' payload.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

End Class
