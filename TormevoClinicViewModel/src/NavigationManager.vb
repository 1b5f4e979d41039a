''' <summary>
''' Navigation between the pages of the application. It keeps the pages (Model.NavPage) the user may
''' open, the history of visited pages for back and forward, and the pages left with unsaved edits.
''' Navigate asks to save a dirty page (through ISavable) before it leaves it, then publishes
''' NavigateEvent so the shell shows the new view. The vendor and participant services managers
''' derive from it and build their own menus from the pages of their module (m_ModuleName).
''' </summary>
Public Class NavigationManager
    Inherits NotifyPropertyChangedBase

#Region "Shared state"
    ''' <summary>
    ''' Every page of the application, loaded once per sign-in (see ClearSharedCache).
    ''' </summary>
    Protected Shared m_AllNavPages As List(Of Model.NavPage)
    ''' <summary>
    ''' The pages of m_AllNavPages the signed-in user has access to.
    ''' </summary>
    Protected Shared m_AllAvailNavPages As List(Of Model.NavPage)
    Private Shared m_NavPageIDDictionary As Dictionary(Of Integer, Model.NavPage)

    Private Shared ReadOnly m_History As New List(Of NavigationObject)
    Private Shared m_HistoryIndex As Integer = -1
    Private Shared ReadOnly m_DirtyPages As New List(Of NavigationObject)
    ''' <summary>
    ''' A navigation held back while the user answers the save-changes question.
    ''' </summary>
    Private Shared m_PendingNavigation As Action

    Private Shared ReadOnly m_SyncLock As New Object
    Private Shared m_Current As NavigationManager
    ''' <summary>
    ''' Every manager made (this one and those of the modules), whose menus ClearSharedCache forgets.
    ''' </summary>
    Private Shared ReadOnly m_Managers As New List(Of NavigationManager)

    ''' <summary>
    ''' The manager of the pages outside the participant and vendor modules.
    ''' </summary>
    Public Shared ReadOnly Property Current As NavigationManager
        Get
            SyncLock m_SyncLock
                If m_Current Is Nothing Then
                    m_Current = New NavigationManager
                    m_Current.Initialize()
                    m_Current.SubscribeToNavigationEvents()
                End If
            End SyncLock
            Return m_Current
        End Get
    End Property

    ''' <summary>
    ''' Set when the user was signed out for inactivity; the login screen reads and clears it.
    ''' </summary>
    Public Shared Property SystemTimeOutOccured As Boolean

    Public Shared ReadOnly Property CurrentPage As NavigationObject
        Get
            SyncLock m_SyncLock
                If m_HistoryIndex < 0 Then Return Nothing
                Return m_History(m_HistoryIndex)
            End SyncLock
        End Get
    End Property

    Public Shared ReadOnly Property CurrentViewModel As ViewModelBase
        Get
            Dim Page = CurrentPage
            Return If(Page Is Nothing, Nothing, Page.ViewModel)
        End Get
    End Property

    ''' <summary>
    ''' Pages left with unsaved edits (the user chose not to save them yet).
    ''' </summary>
    Public Shared ReadOnly Property DirtyPages As List(Of NavigationObject)
        Get
            Return m_DirtyPages
        End Get
    End Property

    Public Shared ReadOnly Property NavPageIDDictionary As Dictionary(Of Integer, Model.NavPage)
        Get
            LoadNavPages()
            Return m_NavPageIDDictionary
        End Get
    End Property

    Public Shared Sub ClearAllDirtyPages()
        SyncLock m_SyncLock
            m_DirtyPages.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Forgets the pages, menus and history of the signed-in user, so the next user starts afresh
    ''' (the shell builds the menus again at the next sign-in).
    ''' </summary>
    Public Shared Sub ClearSharedCache()
        SyncLock m_SyncLock
            m_AllNavPages = Nothing
            m_AllAvailNavPages = Nothing
            m_NavPageIDDictionary = Nothing
            m_History.Clear()
            m_HistoryIndex = -1
            m_DirtyPages.Clear()
            m_PendingNavigation = Nothing
            For Each _Manager In m_Managers
                _Manager.m_ModuleNavPageDictionary = Nothing
                _Manager.TopMenuItems = Nothing
                _Manager.LeftNavPanelMenuItems = Nothing
                _Manager.StaticMenuItems = Nothing
            Next
        End SyncLock
    End Sub

    Private Shared Sub LoadNavPages()
        SyncLock m_SyncLock
            If m_AllNavPages IsNot Nothing Then Return
            m_AllNavPages = Model.NavPage.GetNavPages().ToList()
            ' A page is available when one of the user's permissions points at it.
            Dim PermittedPageIDs = New HashSet(Of Integer)(Model.AppUser.AppUserPermissions.Where(Function(_A) _A.NavPageID.HasValue).Select(Function(_A) _A.NavPageID.Value))
            m_AllAvailNavPages = m_AllNavPages.Where(Function(_P) PermittedPageIDs.Contains(_P.ID)).ToList()
            m_NavPageIDDictionary = m_AllNavPages.ToDictionary(Function(_P) _P.ID)
        End SyncLock
    End Sub
#End Region

#Region "Module state"
    ''' <summary>
    ''' NavModule.Name of the pages this manager builds its menus from; Nothing for all pages.
    ''' </summary>
    Protected m_ModuleName As String
    ''' <summary>
    ''' Set by a navigation that should return to the page it came from once it is done.
    ''' </summary>
    Protected m_NavigateForwardToPreviousPage As Boolean
    Private m_ModuleNavPageDictionary As Dictionary(Of String, Model.NavPage)

    Protected Sub New()
        SyncLock m_SyncLock
            m_Managers.Add(Me)
        End SyncLock
    End Sub

    Protected Overridable Sub Initialize()
        LoadNavPages()
    End Sub

    Public Overridable Property TopMenuItems As List(Of NavMenuItem)
    Public Overridable Property LeftNavPanelMenuItems As List(Of NavMenuItem)
    ''' <summary>
    ''' Whether each page of the fixed menus (by Model.NavPage ID) may be opened by the user.
    ''' </summary>
    Public Overridable Property StaticMenuItems As Dictionary(Of Integer, Boolean)

    ''' <summary>
    ''' The pages of this manager's module that the user may open, by view name.
    ''' </summary>
    Public ReadOnly Property ModuleNavPageDictionary As Dictionary(Of String, Model.NavPage)
        Get
            If m_ModuleNavPageDictionary Is Nothing Then
                LoadNavPages()
                m_ModuleNavPageDictionary = New Dictionary(Of String, Model.NavPage)
                For Each _Page In m_AllAvailNavPages.Where(Function(_P) m_ModuleName Is Nothing OrElse (_P.NavModuleID.HasValue AndAlso _P.NavModule.Name = m_ModuleName))
                    m_ModuleNavPageDictionary(_Page.View) = _Page
                Next
            End If
            Return m_ModuleNavPageDictionary
        End Get
    End Property

    Protected Overridable Sub PopulateLeftNavPanelMenuItems()
        LeftNavPanelMenuItems = ModuleNavPageDictionary.Values.Where(Function(_P) Not _P.ParentID.HasValue).OrderBy(Function(_P) _P.DisplayOrder).Select(Function(_P) New NavMenuItem With {.NavPage = _P}).ToList()
    End Sub

    ''' <summary>
    ''' Works out which pages the user may open and tells the menu (StaticMenuItemsUpdateEvent).
    ''' </summary>
    Public Sub UpdateStaticMenuItemsAccessibility()
        LoadNavPages()
        StaticMenuItems = m_AllNavPages.ToDictionary(Function(_P) _P.ID, Function(_P) m_AllAvailNavPages.Contains(_P))
        EventAggregatorservice.EventService.GetEvent(Of Events.StaticMenuItemsUpdateEvent).Publish(StaticMenuItems)
    End Sub

    ''' <summary>
    ''' View of the page visited before the current one, or Nothing.
    ''' </summary>
    Public ReadOnly Property PreviousView As String
        Get
            SyncLock m_SyncLock
                If m_HistoryIndex < 1 Then Return Nothing
                Return m_History(m_HistoryIndex - 1).View
            End SyncLock
        End Get
    End Property

    Public Function GetMostRecentlyUsedViewModelForViewOfType(View As String) As ViewModelBase
        SyncLock m_SyncLock
            For i = m_HistoryIndex To 0 Step -1
                If m_History(i).View = View Then Return m_History(i).ViewModel
            Next
        End SyncLock
        Return Nothing
    End Function
#End Region

#Region "Navigation"
    ''' <summary>
    ''' Shows View (with ViewModel as its data context, when given). A dirty current page is
    ''' first offered for saving unless IgnoreDirtyPageMessage; OnNavigated runs once the new page
    ''' is current.
    ''' </summary>
    Public Sub Navigate(View As String, Optional ViewModel As ViewModelBase = Nothing, Optional ContextObject As Model.ModelBase = Nothing,
                        Optional AddToHistory As Boolean = True, Optional OnNavigated As Action = Nothing, Optional Shell As Shells? = Nothing,
                        Optional IgnoreDirtyPageMessage As Boolean = False)
        Dim DoNavigate As Action = Sub() ShowPage(New NavigationObject With {.View = View, .ViewModel = ViewModel, .ContextObject = ContextObject, .InTime = Model.TormevoDateTime.Now},
                                                  AddToHistory, OnNavigated, Shell)
        If IgnoreDirtyPageMessage OrElse Not ShowSaveChangesWarning(DoNavigate) Then DoNavigate()
    End Sub

    Public Sub NavigateBack(Optional ViewModel As ViewModelBase = Nothing)
        Dim Target As NavigationObject
        SyncLock m_SyncLock
            If m_HistoryIndex < 1 Then Return
            Target = m_History(m_HistoryIndex - 1)
        End SyncLock
        Dim DoNavigate As Action = Sub()
                                       SyncLock m_SyncLock
                                           m_HistoryIndex -= 1
                                       End SyncLock
                                       ShowPage(Target, False, Nothing, Nothing)
                                   End Sub
        ' The page being left knows a back navigation is under way while the save question runs.
        Dim Leaving As ViewModelBase = If(CurrentPage Is Nothing, Nothing, CurrentPage.ViewModel)
        If Leaving IsNot Nothing Then Leaving.IsNavigateBackInProgress = True
        Dim Held As Boolean
        Try
            Held = ShowSaveChangesWarning(DoNavigate)
        Finally
            If Leaving IsNot Nothing Then Leaving.IsNavigateBackInProgress = False
        End Try
        If Not Held Then DoNavigate()
    End Sub

    Public Sub NavigateForward()
        Dim Target As NavigationObject
        SyncLock m_SyncLock
            If m_HistoryIndex >= m_History.Count - 1 Then Return
            Target = m_History(m_HistoryIndex + 1)
        End SyncLock
        Dim DoNavigate As Action = Sub()
                                       SyncLock m_SyncLock
                                           m_HistoryIndex += 1
                                       End SyncLock
                                       ShowPage(Target, False, Nothing, Nothing)
                                   End Sub
        If Not ShowSaveChangesWarning(DoNavigate) Then DoNavigate()
    End Sub

    ''' <summary>
    ''' Carries out the navigation held back by the save-changes question.
    ''' </summary>
    Public Sub ResumeNavigate()
        Dim Pending As Action
        SyncLock m_SyncLock
            Pending = m_PendingNavigation
            m_PendingNavigation = Nothing
        End SyncLock
        If Pending IsNot Nothing Then Pending()
    End Sub

    ''' <summary>
    ''' Asks whether to save a dirty current page. Yes saves it through ISavable (and holds the
    ''' navigation when the save fails), No keeps it among DirtyPages, Cancel stays on the page.
    ''' Returns True when Navigation must not run now.
    ''' </summary>
    Protected Function ShowSaveChangesWarning(Navigation As Action) As Boolean
        Dim Page = CurrentPage
        If Page Is Nothing OrElse Page.ViewModel Is Nothing OrElse Not Page.ViewModel.PageIsDirty Then Return False
        Select Case MessageBoxHelper.AskToSaveChanges()
            Case MessageBoxResult.Yes
                Dim Savable = TryCast(Page.ViewModel, ISavable)
                If Savable IsNot Nothing AndAlso Savable.Validate() AndAlso Savable.Save() Then Return False
                SyncLock m_SyncLock
                    m_PendingNavigation = Navigation
                End SyncLock
                Return True
            Case MessageBoxResult.No
                SyncLock m_SyncLock
                    If Not m_DirtyPages.Any(Function(_D) _D.IsSameAs(Page)) Then m_DirtyPages.Add(Page)
                End SyncLock
                Return False
            Case Else
                Return True
        End Select
    End Function

    Private Sub ShowPage(Page As NavigationObject, AddToHistory As Boolean, OnNavigated As Action, Shell As Shells?)
        RecordPage(Page, AddToHistory, True, Shell)
        If OnNavigated IsNot Nothing Then OnNavigated()
    End Sub

    ''' <summary>
    ''' Makes Page the current one (in the history when AddToHistory); Publish has the shell show it.
    ''' </summary>
    Protected Sub RecordPage(Page As NavigationObject, AddToHistory As Boolean, Publish As Boolean, Optional Shell As Shells? = Nothing)
        SyncLock m_SyncLock
            Dim Leaving = CurrentPage
            If Leaving IsNot Nothing Then Leaving.OutTime = Model.TormevoDateTime.Now
            If AddToHistory Then
                ' A new page drops the pages that were ahead of the current one.
                If m_HistoryIndex < m_History.Count - 1 Then m_History.RemoveRange(m_HistoryIndex + 1, m_History.Count - m_HistoryIndex - 1)
                m_History.Add(Page)
                m_HistoryIndex = m_History.Count - 1
            End If
        End SyncLock
        ' A Participant Services page shows in the family folder (Shells.FamilySummary), which keeps the current applicant,
        ' whichever manager or event opens it (also back and forward).
        If ParticipantServicesNavigationManager.Current.ModuleNavPageDictionary.ContainsKey(Page.View) Then Shell = Shells.FamilySummary
        If Publish Then EventAggregatorservice.EventService.GetEvent(Of Events.NavigateEvent).Publish(New NavigationPayload With {.Destination = Page.View, .DataContext = Page.ViewModel, .Shell = Shell})
    End Sub

    ''' <summary>
    ''' The pages outside the participant and vendor modules ask for navigation through the
    ''' NavigationManager events; the manager of those pages carries them out, as each module's
    ''' manager does its own module's events.
    ''' </summary>
    Private Sub SubscribeToNavigationEvents()
        With EventAggregatorservice.EventService
            .GetEvent(Of Events.NavigationManagerNavigateEvent).Subscribe(
                Sub(_P) Navigate(_P.View, _P.ViewModel, Nothing, True, Nothing, Nothing, _P.IgnoreDirtyPageMessage), Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread, True)
            .GetEvent(Of Events.NavigationManagerNavigateAndForwardBackEvent).Subscribe(
                Sub(_P) Navigate(_P.View, _P.ViewModel, Nothing, True, Sub() m_NavigateForwardToPreviousPage = True, Nothing, _P.IgnoreDirtyPageMessage), Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread, True)
            .GetEvent(Of Events.NavigationManagerNavigateByIDEvent).Subscribe(
                Sub(_ID)
                    Dim Page As Model.NavPage = Nothing
                    If NavPageIDDictionary.TryGetValue(_ID, Page) AndAlso Page IsNot Nothing Then Navigate(Page.View)
                End Sub, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread, True)
            ' A user signed out for inactivity (ViewModelBase.AutoLogOff) goes to the login view, whose new
            ' view model (the shell makes it, as for Menu's Logout) logs the user off; nobody is there to
            ' answer the save question.
            .GetEvent(Of Events.ApplicationTimeOutNavigateEvent).Subscribe(
                Sub(_P) Navigate(_P.View, _P.ViewModel, Nothing, True, Nothing, Nothing, True),
                Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread, True)
        End With
    End Sub

    Protected Sub StartAsynchronousTasksOnNonUIThread(Work As Action)
        System.Threading.Tasks.Task.Factory.StartNew(Work)
    End Sub
#End Region

End Class
