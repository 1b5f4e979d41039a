''' <summary>
''' Singleton navigation manager for Participant Services. It keeps the family, individual and
''' application being worked on (from the Update... events), builds the top menu and the left
''' tree of the module and routes participant navigation events.
''' </summary>
Public Class ParticipantServicesNavigationManager
    Inherits NavigationManager

    Private Shared ReadOnly m_SyncLoc As New Object
    Protected Shared m_Current As ParticipantServicesNavigationManager

    Public Shared ReadOnly Property Current As ParticipantServicesNavigationManager
        Get
            SyncLock m_SyncLoc
                If m_Current Is Nothing Then
                    m_Current = New ParticipantServicesNavigationManager
                    m_Current.Initialize()
                End If
            End SyncLock
            Return m_Current
        End Get
    End Property

    Private Sub New()
        ' Must match NavModule.Name in the page data, because the menus filter pages on it.
        m_ModuleName = "Participant Services"
    End Sub

    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        With EventAggregatorservice.EventService
            .GetEvent(Of Events.ParticipantServicesNavigateEvent).Subscribe(AddressOf OnNavigate, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
            .GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Subscribe(AddressOf OnNavigateAndForwardBack, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
            .GetEvent(Of Events.ParticipantServicesNavigateByIDEvent).Subscribe(AddressOf OnNavigateByID, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
            .GetEvent(Of Events.UpdateCurrentFamilyEvent).Subscribe(Sub(_F) CurrentFamily = _F, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.PublisherThread, True)
            .GetEvent(Of Events.UpdateCurrentApplicantEvent).Subscribe(Sub(_I) CurrentIndividual = _I, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.PublisherThread, True)
            .GetEvent(Of Events.SetPhalconURLDataEvent).Subscribe(Sub(_P) PhalconURLData = _P, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.PublisherThread, True)
        End With
    End Sub

    Public Overrides Property TopMenuItems As List(Of NavMenuItem)
    Public Overrides Property LeftNavPanelMenuItems As List(Of NavMenuItem)

    Private m_CurrentFamily As Model.Family
    Private m_CurrentFamilyAllIndividualHeaderDetails As List(Of Model.IndividualHeaderDetails)

    ''' <summary>
    ''' The family open in the participant shell. Changing it forgets its members' header details.
    ''' </summary>
    Public Property CurrentFamily As Model.Family
        Get
            Return m_CurrentFamily
        End Get
        Set(value As Model.Family)
            m_CurrentFamily = value
            m_CurrentFamilyAllIndividualHeaderDetails = Nothing
            RaisePropertyChanged("CurrentFamily")
        End Set
    End Property

    Public Property CurrentIndividual As Model.Individual

    ''' <summary>
    ''' The application (certification) of the current individual.
    ''' </summary>
    Public ReadOnly Property CurrentApplication As Model.Application
        Get
            Return If(CurrentIndividual Is Nothing, Nothing, CurrentIndividual.Application)
        End Get
    End Property

    ''' <summary>
    ''' Header details of every living member of the current family, loaded once per family.
    ''' </summary>
    Public ReadOnly Property CurrentFamilyAllIndividualHeaderDetails As List(Of Model.IndividualHeaderDetails)
        Get
            If m_CurrentFamilyAllIndividualHeaderDetails Is Nothing AndAlso m_CurrentFamily IsNot Nothing AndAlso m_CurrentFamily.LivingIndividuals IsNot Nothing Then
                m_CurrentFamilyAllIndividualHeaderDetails = m_CurrentFamily.LivingIndividuals.Select(Function(_I) _I.GetIndividualHeaderDetails()).ToList()
            End If
            Return m_CurrentFamilyAllIndividualHeaderDetails
        End Get
    End Property

    ''' <summary>
    ''' The page request that opened the participant shell from a URL, if any.
    ''' </summary>
    Public Property PhalconURLData As PhalconURLParser

    Public Sub PopulateTopMenuItems()
        TopMenuItems = ModuleNavPageDictionary.Values.Where(Function(_P) Not _P.ParentID.HasValue AndAlso (Tormevo.ProxyService.DisconnectedParameters.Online OrElse _P.AllowDisconnected)).
            OrderBy(Function(_P) _P.DisplayOrder).Select(Function(_P) New NavMenuItem With {.NavPage = _P}).ToList()
        EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesUpdateMenuEvent).Publish(TopMenuItems)
    End Sub

    Protected Overrides Sub PopulateLeftNavPanelMenuItems()
        MyBase.PopulateLeftNavPanelMenuItems()
        For Each _Item In LeftNavPanelMenuItems
            Dim Parent = _Item
            _Item.Children = ModuleNavPageDictionary.Values.Where(Function(_P) _P.ParentID.HasValue AndAlso _P.ParentID.Value = Parent.NavPage.ID).
                OrderBy(Function(_P) _P.DisplayOrder).Select(Function(_P) New NavMenuItem With {.NavPage = _P, .Parent = Parent}).ToList()
        Next
        EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesUpdateLeftNavPanelEvent).Publish(LeftNavPanelMenuItems)
    End Sub

    ''' <summary>
    ''' Records a page the shell has already shown (or, with Publish, shows it) and selects it in
    ''' the left tree.
    ''' </summary>
    Public Sub PushCurrentPageToNavStackAndUpdate(AddToHistory As Boolean, View As String, ViewModel As ViewModelBase,
                                                  Optional ContextObject As Model.ModelBase = Nothing, Optional Publish As Boolean = True)
        RecordPage(New NavigationObject With {.View = View, .ViewModel = ViewModel, .ContextObject = ContextObject, .InTime = Model.TormevoDateTime.Now}, AddToHistory, Publish, Shells.ParticipantShell)
        If LeftNavPanelMenuItems Is Nothing Then PopulateLeftNavPanelMenuItems()
    End Sub

    ''' <summary>
    ''' Selects the left-tree item (top level or child) of View and unselects the others.
    ''' </summary>
    Public Sub SelectNavPageItemInLeftNavMenus(View As String)
        If LeftNavPanelMenuItems Is Nothing Then Return
        For Each _Item In LeftNavPanelMenuItems
            _Item.IsSelected = _Item.View = View
            If _Item.Children Is Nothing Then Continue For
            For Each _Child In _Item.Children
                _Child.IsSelected = _Child.View = View
                If _Child.IsSelected Then _Item.IsExpanded = True
            Next
        Next
    End Sub

    ''' <summary>
    ''' Whether the user may open at least one page under Certification for women (Item1) and for
    ''' infants or children (Item2). A page without WIC categories serves every category, except
    ''' for Role "i" (an individual), which counts only pages meant for individual categories.
    ''' WicCategoryCode, when given, narrows the pages to that category.
    ''' </summary>
    Public Function UserHasAccessToAtleastOneCertificationModulePage(Role As String, WicCategoryCode As String) As Tuple(Of Boolean, Boolean)
        Dim Certification = ModuleNavPageDictionary.Values.FirstOrDefault(Function(_P) _P.LinkText = "Certification")
        If Certification Is Nothing Then Return Tuple.Create(False, False)
        Dim Pages = ModuleNavPageDictionary.Values.Where(Function(_P) _P.ID = Certification.ID OrElse (_P.ParentID.HasValue AndAlso _P.ParentID.Value = Certification.ID)).ToList()
        Dim ChildCategories = {Model.WicCategory.Infant.ToString(), Model.WicCategory.Child.ToString()}
        Dim Serves = Function(_P As Model.NavPage, ForChild As Boolean) As Boolean
                         Dim Codes = If(_P.WICCategories, New List(Of Model.Lookup.WICCategory)).Select(Function(_C) _C.Name).ToList()
                         If Codes.Count = 0 Then Return Not String.Equals(Role, "i", StringComparison.OrdinalIgnoreCase)
                         If WicCategoryCode IsNot Nothing AndAlso Not Codes.Contains(WicCategoryCode) Then Return False
                         Return Codes.Any(Function(_C) ChildCategories.Contains(_C) = ForChild)
                     End Function
        Return Tuple.Create(Pages.Any(Function(_P) Serves(_P, False)), Pages.Any(Function(_P) Serves(_P, True)))
    End Function

    Private Sub OnNavigate(payload As Events.NavMgrNavigationPayload)
        StartAsynchronousTasksOnNonUIThread(Sub() Navigate(payload.View, payload.ViewModel, Nothing, True, Nothing, Shells.ParticipantShell, payload.IgnoreDirtyPageMessage))
    End Sub

    Private Sub OnNavigateAndForwardBack(payload As Events.NavMgrNavigationPayload)
        StartAsynchronousTasksOnNonUIThread(Sub() Navigate(payload.View, payload.ViewModel, Nothing, True, Sub() Me.m_NavigateForwardToPreviousPage = True, Shells.ParticipantShell, payload.IgnoreDirtyPageMessage))
    End Sub

    Private Sub OnNavigateByID(navPageID As Integer)
        Dim Page As Model.NavPage = Nothing
        If NavPageIDDictionary.TryGetValue(navPageID, Page) AndAlso Page IsNot Nothing Then
            StartAsynchronousTasksOnNonUIThread(Sub() Navigate(Page.View, Nothing, Nothing, True, Nothing, Shells.ParticipantShell))
        End If
    End Sub
End Class
