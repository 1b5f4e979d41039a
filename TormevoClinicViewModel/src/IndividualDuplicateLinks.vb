' Lists the duplicate-record links of one individual as child view models, each showing the linked
' individual's family, address, certification and WIC category data. Each child also offers
' commands to open that family or remove the link. The parent builds its children either from the
' navigation manager's current individual or from a supplied list, gives them its single
' MessageBoxVM, and subscribes to each child's UnlinkCompleted event. When a user confirms an
' unlink, the child unlinks its model and raises the event; the parent then drops the row,
' publishes the link to refresh the family banner, and shows the empty message once no links
' remain.
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Collections.ObjectModel
Imports System.Windows.Input

Public Class IndividualDuplicateLinks
    Inherits ViewModelBase

#Region "Fields"
    ''' <summary>
    ''' Starts as an empty collection so IndividualLinks is never Nothing, even when the constructor
    ''' finds no links and Initialize never runs.
    ''' </summary>
    Private m_Links As ObservableCollection(Of IndividualDuplicateLink) = New ObservableCollection(Of IndividualDuplicateLink)
    Private m_EmptyLinksMessage As String
#End Region

#Region "Constructor"
    Public Sub New()
        ' When there is no current individual or it has no links, only the empty message is set;
        ' m_Links stays empty and MessageBoxVM is left unassigned.
        Dim ind = ParticipantServicesNavigationManager.Current.CurrentIndividual
        If ind IsNot Nothing Then
            Dim links = DuplicateIndividualLink.GetDuplicateIndividualLinksByIndividualID(ind.ID, True)

            ' Count is converted to Boolean, so any nonzero count builds the child rows.
            If links.Count Then
                Initialize(links)
            Else
                'Single individual has no duplicate links at all.
                m_EmptyLinksMessage = StringTable.IndividualDuplicateLink.IndividualHasNoDuplicates
            End If
        Else
            'Single individual has no duplicate links at all.
            m_EmptyLinksMessage = StringTable.IndividualDuplicateLink.IndividualHasNoDuplicates
        End If

    End Sub
    ''' <summary>
    ''' Goes straight to Initialize, so m_EmptyLinksMessage is not set here, even when the list is
    ''' empty.
    ''' </summary>
    Public Sub New(ByVal Links As List(Of DuplicateIndividualLink))
        Initialize(Links)
    End Sub
    ''' <summary>
    ''' A fresh MessageBoxVM is created once and shared by every child, so each unlink confirmation
    ''' prompt is shown through this parent's message box.
    ''' </summary>
    Private Sub Initialize(ByVal Links As List(Of DuplicateIndividualLink))
        m_Links = New ObservableCollection(Of IndividualDuplicateLink)
        'message box 
        Me.MessageBoxVM = New MessageBoxVM
        'Links Data
        Links.ForEach(Sub(x)
                          ' Duplicate individual don't load family by default
                          If x.DuplicateIndividual Is Nothing Then
                              ' Loaded here because the next line reads the duplicate individual's
                              ' Family, which would fail on a link whose individual was not
                              ' loaded.
                              x.DuplicateIndividual = DuplicateIndividualLink.GetIndividualByID(x.DuplicateIndividualID)
                          End If
                          Dim linkVM = New IndividualDuplicateLink(x, x.DuplicateIndividual.Family)
                          linkVM.MessageBoxVM = Me.MessageBoxVM
                          ' Without this subscription, an unlinked row would stay in the list and
                          ' the banner event would never be published.
                          AddHandler linkVM.UnlinkCompleted, AddressOf OnUnlinkCompleted
                          IndividualLinks.Add(linkVM)

                      End Sub)
    End Sub


#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns True only for a non-empty collection; in every other path the getter ends without a
    ''' Return and yields the Boolean default, False.
    ''' </summary>
    Public ReadOnly Property IsSelectedIndividualHasDuplicates As Boolean
        Get
            If m_Links IsNot Nothing Then
                If m_Links.Count Then
                    Return True
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property IndividualLinks As ObservableCollection(Of IndividualDuplicateLink)
        Get
            Return m_Links
        End Get
    End Property

    Public ReadOnly Property EmptyMessage As String
        Get
            Return m_EmptyLinksMessage
        End Get
    End Property

    ''' <summary>
    ''' Setting this pushes the value down to every child row, which then re-evaluates its own
    ''' commands.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return MyBase.PageIsReadOnly
        End Get
        Set(value As Boolean)
            MyBase.PageIsReadOnly = value
            RaisePropertyChanged("PageIsReadOnly")
            ResetPermissionOnChildView()
        End Set
    End Property
#End Region

#Region "Commands"
    Public ReadOnly Property CancelCommand() As ICommand
        Get
            ' A new RelayCommand is created on every read; it publishes a navigate-back request
            ' with no payload.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

#Region "Command Handlers"

    Private Sub OnCancel(ByVal param As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
#End Region

#Region "Support Function."
    Private Sub ResetPermissionOnChildView()
        If IndividualLinks IsNot Nothing And IndividualLinks.Count > 0 Then
            For Each indiviudal In IndividualLinks
                indiviudal.PageIsReadOnly = PageIsReadOnly()
            Next
        End If
    End Sub

    ''' <summary>
    ''' The link is removed first so the following Count check already reflects it; for example,
    ''' removing the last of one link gives Count 0 and shows the empty message.
    ''' </summary>
    Private Sub OnUnlinkCompleted(Link As IndividualDuplicateLink)
        'remove link from list
        Me.IndividualLinks.Remove(Link)
        'publish event
        EventAggregatorservice.EventService.GetEvent(Of Events.UpdateFamilyBannerSelectedIndividualLinksEvent).Publish(Link.LinkModel)
        'Remove the empty lable text incase needed 
        If Me.IndividualLinks.Count = 0 Then
            m_EmptyLinksMessage = StringTable.IndividualDuplicateLink.IndividualHasNoDuplicates
            ' Both names are raised so the view re-reads the now False flag together with the new
            ' message.
            RaisePropertyChanged("IsSelectedIndividualHasDuplicates", "EmptyMessage")
        End If
    End Sub

#End Region

End Class

''' <summary>
''' One row in the duplicate list. All display values are computed once in the constructor, so later
''' changes to the individual are not reflected. Unlinking requires a Yes answer in a confirmation
''' box before the model is changed.
''' </summary>
Public Class IndividualDuplicateLink
    Inherits ApplicantListMemberVM

#Region "Events"
    Public Event UnlinkCompleted(Link As IndividualDuplicateLink)
#End Region

    Private m_Family As Family
    Private m_Link As DuplicateIndividualLink
    Private m_Individual As Individual
    Private m_ParticipantAge As String
    Private m_IndividualDetails As IndividualHeaderDetails
    Private m_Status As String
    Private m_CertificaitonPeriod As String
    Private m_IsWoman As Boolean
    Private m_IsFemaleChild As Boolean
    Private m_IsMaleChild As Boolean
    Private m_IsFemaleInfant As Boolean
    Private m_IsMaleInfant As Boolean
    Private m_WICCategoryDisplayText As String
    Private m_NextFoodIssuanceDate As String = String.Empty

#Region "Comstructor"
    ''' <summary>
    ''' Link.DuplicateIndividual must already be set, since it is handed to the base constructor and
    ''' read for age, category and gender.
    ''' </summary>
    Public Sub New(Link As DuplicateIndividualLink, Family As Family)
        MyBase.New(Link.DuplicateIndividual)
        m_Link = Link
        m_Individual = m_Link.DuplicateIndividual
        m_Family = Family
        m_WICCategoryDisplayText = m_Individual.GetWICCategoryName()
        m_ParticipantAge = (New Age(m_Individual.DateOfBirth.Date)).ToString()
        m_IndividualDetails = IndividualModel.GetIndividualHeaderDetails()
        m_Status = Individual.GetWICStatusName(m_IndividualDetails.Status.ToString())
        ' For Expired or Terminated status, the period is rebuilt from the most recent
        ' certification as "start - end" in short date format; otherwise the header's own period
        ' text is used.
        If m_IndividualDetails.Status = WicStatus.Expired OrElse m_IndividualDetails.Status = WicStatus.Terminated Then
            Dim details = IndividualModel.GetRecentCertificationDetails()
            m_CertificaitonPeriod = details.StartDate.ToShortDateString & " - " & details.EndDate.ToShortDateString
        Else
            m_CertificaitonPeriod = m_IndividualDetails.CertificationPeriod
        End If
        If m_IndividualDetails.NextFoodIssuanceDate.HasValue Then
            ' The "d" format gives the current culture's short date; with no date the field keeps
            ' its initial empty string.
            m_NextFoodIssuanceDate = m_IndividualDetails.NextFoodIssuanceDate.Value.ToString("d")
        End If


        ' Exactly one of the five flags ends up True: woman, or else the individual is cast to
        ' Child and split by Infant category and gender, with any gender other than Female counted
        ' as male. The cast throws if the individual is neither a woman nor a Child.
        If m_Individual.IsWoman Then
            m_IsWoman = True
        Else
            Dim c = DirectCast(m_Individual, Child)
            If c.WicCategory = WicCategory.Infant Then
                If c.Gender = Model.Gender.Female Then
                    m_IsFemaleInfant = True
                Else
                    m_IsMaleInfant = True
                End If
            Else
                If c.Gender = Model.Gender.Female Then
                    m_IsFemaleChild = True
                Else
                    m_IsMaleChild = True
                End If
            End If
        End If


    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property LinkModel As DuplicateIndividualLink
        Get
            Return m_Link
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return IndividualModel.FullName
        End Get
    End Property

    Public ReadOnly Property WICCategoryDisplayText() As String
        Get
            Return m_WICCategoryDisplayText
        End Get
    End Property

    Public ReadOnly Property FamilyID() As String
        Get
            Return m_Family.WicId
        End Get
    End Property

    Public ReadOnly Property ParticipantAge() As String
        Get
            Return m_ParticipantAge
        End Get
    End Property

    Public ReadOnly Property Status() As String
        Get
            Return m_Status
        End Get
    End Property

    Public ReadOnly Property CertificationPeriod() As String
        Get
            Return m_CertificaitonPeriod
        End Get
    End Property

    Public ReadOnly Property NextFoodIssuanceDate() As String
        Get
            Return m_NextFoodIssuanceDate
        End Get
    End Property


    Public ReadOnly Property IsWoman() As Boolean
        Get
            Return m_IsWoman
        End Get
    End Property
    Public ReadOnly Property IsFemaleChild() As Boolean
        Get
            Return m_IsFemaleChild
        End Get
    End Property

    Public ReadOnly Property IsMaleChild() As Boolean
        Get
            Return m_IsMaleChild
        End Get
    End Property

    Public ReadOnly Property IsFemaleInfant() As Boolean
        Get
            Return m_IsFemaleInfant
        End Get
    End Property
    Public ReadOnly Property IsMaleInfant() As Boolean
        Get
            Return m_IsMaleInfant
        End Get
    End Property

    Public Overrides Property PageIsReadOnly As Boolean
        Set(value As Boolean)
            MyBase.PageIsReadOnly = value
            RaisePropertyChanged("PageIsReadOnly")
            ' ReApplyCommand is raised as well so its enabled state is refreshed when read-only
            ' mode changes.
            RaisePropertyChanged("ReApplyCommand")
        End Set
        Get
            Return MyBase.PageIsReadOnly
        End Get
    End Property

    Public ReadOnly Property Address As String
        Get
            If m_Family.PhysicalAddress Is Nothing Then Return Nothing

            Return m_Family.PhysicalAddress.StreetAddress1
        End Get
    End Property
    ''' <summary>
    ''' The ", " is appended only when the city is non-blank and a state or zip follows; for
    ''' example, city "Dayton" with only zip "45402" gives "Dayton, ", while with neither it gives
    ''' "Dayton".
    ''' </summary>
    Public ReadOnly Property City As String
        Get
            If m_Family.PhysicalAddress Is Nothing Then Return Nothing

            Dim cityText As String = m_Family.PhysicalAddress.City
            If Not String.IsNullOrWhiteSpace(cityText) Then
                If (Not String.IsNullOrWhiteSpace(State) OrElse Not String.IsNullOrWhiteSpace(Zip)) Then
                    cityText &= ", "
                End If
            End If
            Return cityText
        End Get
    End Property
    Public ReadOnly Property State As String
        Get
            If m_Family.PhysicalAddress Is Nothing Then Return Nothing
            If m_Family.PhysicalAddress.State Is Nothing Then Return Nothing

            Return m_Family.PhysicalAddress.State.Abbreviation
        End Get
    End Property
    Public ReadOnly Property Zip As String
        Get
            If m_Family.PhysicalAddress Is Nothing Then Return Nothing

            Return m_Family.PhysicalAddress.ZipCode
        End Get
    End Property
    Public ReadOnly Property ClinicName As String
        Get
            Return m_Family.Clinic.DisplayName
        End Get
    End Property
    Public ReadOnly Property LocalAgencyName As String
        Get
            Return m_Family.Clinic.LocalAgency.DisplayName
        End Get
    End Property
#End Region

#Region "Commands"
    Public ReadOnly Property OpenFamilyCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnOpenFamily)
        End Get
    End Property

    Public ReadOnly Property UnlinkCommand() As ICommand
        Get
            ' CanExecute asks SecurityManager.HasAccess about the unlinking-duplicates function,
            ' passing whether the page is editable.
            Return New RelayCommand(AddressOf OnUnlink, Function() SecurityManager.HasAccess(SecFuncType.X69_ExtendFamilySummaryScreenRightClickOptions_UnlinkingDuplicates, Not PageIsReadOnly))
        End Get
    End Property

#End Region

#Region "Command Handlers"
    Private Sub OnOpenFamily(ByVal param As Object)
        ' Nothing happens when the duplicate's family is not loaded. Otherwise the family is made
        ' current, then navigation goes to the first child view of the "Certification" left-nav
        ' item, falling back to "FamilyView" when the menu, that item or its children are missing.
        If m_Link.DuplicateIndividual.Family IsNot Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentFamilyEvent).Publish(m_Link.DuplicateIndividual.Family)
            Dim rightPanelName = "FamilyView"
            'Updating Left nav Panel
            If ParticipantServicesNavigationManager.Current.LeftNavPanelMenuItems IsNot Nothing Then
                Dim certificationMenuItem = ParticipantServicesNavigationManager.Current.LeftNavPanelMenuItems.Where(Function(x) x.LinkText = "Certification").FirstOrDefault()
                If certificationMenuItem IsNot Nothing Then
                    If certificationMenuItem.Children.Count > 0 Then
                        rightPanelName = certificationMenuItem.Children(0).View
                    End If
                End If
            End If
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish(rightPanelName)
        End If

    End Sub

    Private Sub OnUnlink(ByVal param As Object)
        ' OnUnlinkConfirmation is called with the button the user pressed.
        ShowMessageBox(StringTable.IndividualDuplicateLink.UnlinkConfirmationMessage, StringTable.IndividualDuplicateLink.UnlinkConfirmationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnUnlinkConfirmation, False)

    End Sub

    Private Sub OnUnlinkConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' The model is unlinked and marked before the event, so the parent publishes a link
            ' that already has IsUnlinked set.
            m_Link.UnLink()
            m_Link.IsUnlinked = True
            RaiseEvent UnlinkCompleted(Me)
        End If
    End Sub

#End Region

End Class
