' Keeps the shell's bindable state: current page details, dirty flag, user name, location, and the
' branding title and logo. Each setter raises a change notice, and some also notify computed
' read-only properties that read AppUser or SystemConfiguration instead of a field. Subclasses
' push values in through the protected OnSet methods and OnNavigate. OnNavigate publishes through
' the shared EventService before it stores the payload. Branding starts from the app-settings logo
' and the configured title, goes back to those defaults when the user name is cleared, and takes
' the selected state agency's values when a location is set.
Imports System.Configuration
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class ShellViewModelBase
    Inherits ViewModelBase

#Region "Constructor"
    ''' <summary>
    ''' The logo comes from the WicDefaultLogoPath app setting. If the configured title can't be
    ''' read for any reason, the fixed default title is used instead.
    ''' </summary>
    Public Sub New()

        m_LogoPath = ConfigurationManager.AppSettings("WicDefaultLogoPath")
        Try
            m_SystemTitle = SystemConfiguration.Current.SystemTitle
        Catch ex As Exception
            m_SystemTitle = "Tormevo WIC"
        End Try
    End Sub
#End Region

#Region "ShellNavigationPayload Property"
    ''' <summary>
    ''' Set by OnNavigate, after that method has published its events.
    ''' </summary>
    Private m_ShellNavigationPayload As NavigationPayload
    Public Property ShellNavigationPayload As NavigationPayload
        Get
            Return m_ShellNavigationPayload
        End Get
        Set(ByVal value As NavigationPayload)
            m_ShellNavigationPayload = value
            RaisePropertyChanged("ShellNavigationPayload")
        End Set
    End Property
#End Region

#Region "IsLocationTypeSelected Property"
    ''' <summary>
    ''' Reads AppUser on every call rather than a field, so bindings only see a new value when a
    ''' setter raises a notice for this name.
    ''' </summary>
    Public ReadOnly Property IsLocationTypeSelected As Boolean
        Get
            Return AppUser.LocationContext <> Nothing
        End Get
    End Property
#End Region

#Region "IsMenuVisible Property"
    Public ReadOnly Property IsMenuVisible As Boolean
        Get
            ' And does not short-circuit, so all three checks run on each read. The menu shows
            ' only with a location context, a non-empty user name and a logged-in AppUser.
            Return IsLocationTypeSelected And Not String.IsNullOrEmpty(LoggedinUserName) And AppUser.LoggedInUser IsNot Nothing
        End Get
    End Property
#End Region

#Region "LoggedinUserName Property"

    Private m_LoggedinUserName As String

    Public Property LoggedinUserName As String
        Get
            Return m_LoggedinUserName
        End Get
        Set(value As String)
            m_LoggedinUserName = value
            ' IsMenuVisible depends on this name, so it is notified as well.
            RaisePropertyChanged("LoggedinUserName", "IsMenuVisible")
        End Set
    End Property
#End Region

#Region "SelectedLocationName Property"

    Private m_SelectedLocationName As String

    Public Property SelectedLocationName As String
        Get
            Return m_SelectedLocationName
        End Get
        Set(value As String)
            m_SelectedLocationName = value
            ' Notifies the computed properties that derive from AppUser's location state, so bound
            ' views refresh them after a location change.
            RaisePropertyChanged("DisplayLocationName", "IsLocationTypeSelected", "IsMenuVisible")

        End Set
    End Property

#End Region

#Region "CurrentStateAgencyTitle Property"
    ''' <summary>
    ''' Backing field for CurrentStateAgencyTitle; the constructor and OnSetLoggedinUserName also
    ''' fill it with the default title.
    ''' </summary>
    Private m_SystemTitle As String
    Public Property CurrentStateAgencyTitle As String
        Get
            Return m_SystemTitle
        End Get
        Set(value As String)
            m_SystemTitle = value
            RaisePropertyChanged("CurrentStateAgencyTitle")
        End Set
    End Property
#End Region

#Region "CurrentWicImagePath Property"
    Private m_LogoPath As String
    Public Property CurrentWicImagePath As String
        Get
            Return m_LogoPath
        End Get
        Set(value As String)
            m_LogoPath = value
            RaisePropertyChanged("CurrentWicImagePath")
        End Set
    End Property
#End Region

#Region "DisplayLocationName Property"

    Public ReadOnly Property DisplayLocationName As String
        Get
            ' Returns the DisplayName of the object that matches the context. For example, Clinic
            ' gives SelectedClinicLocation.DisplayName; any other value falls through to Nothing.
            Select Case Tormevo.Model.AppUser.LocationContext
                Case LocationContext.State
                    Return AppUser.SelectedStateAgency.DisplayName
                Case LocationContext.Local
                    Return AppUser.SelectedLocalAgency.DisplayName
                Case LocationContext.Clinic
                    Return AppUser.SelectedClinicLocation.DisplayName

            End Select
            Return Nothing
        End Get
    End Property
#End Region

#Region "ContentPageName Property"

    Private m_ContentPageName As String

    Public Property ContentPageName As String
        Get
            Return m_ContentPageName
        End Get
        Set(value As String)
            m_ContentPageName = value
            RaisePropertyChanged("ContentPageName")

        End Set
    End Property
#End Region

#Region "DisplayContentPageId Property"
    Public ReadOnly Property DisplayContentPageId As String
        Get
            ' Ids are compared with the string form of a PortalPages value. For
            ' ManagePriceSurveys, when a configuration is loaded that says price surveys are not
            ' at subcategory level, the PriceSurvey id is shown instead. Otherwise the stored id
            ' is returned unchanged.
            If Equals(m_ContentPageId, CStr(PortalPages.ManagePriceSurveys)) Then
                If SystemConfiguration.Current IsNot Nothing AndAlso Not SystemConfiguration.Current.IsSubcategoryLevelPriceSurvey Then
                    Return CStr(PortalPages.PriceSurvey)
                Else
                    Return m_ContentPageId
                End If
            Else
                Return m_ContentPageId
            End If
        End Get
    End Property
#End Region

#Region "ContentPageId Property"

    Private m_ContentPageId As String

    Public Property ContentPageId As String
        Get
            Return m_ContentPageId
        End Get
        Set(value As String)
            m_ContentPageId = value
            ' DisplayContentPageId is computed from this id, so it is notified too.
            RaisePropertyChanged("ContentPageId", "DisplayContentPageId")
        End Set
    End Property
#End Region

#Region "ContentPageTitle Property"

    Private m_ContentPageTitle As String

    ''' <summary>
    ''' This is the current title while m_lastContentPageTitle is the previous title.
    ''' When user clicks on EBT ACTIVITY HISTORY screen the current title will change.
    ''' But we need to display back the original title when user click on 'Return to current redemption button' from EBTActivity History screen. 
    ''' So we are storing the last page title before EBT ACTIVITY HISTORY screen is loaded.
    ''' </summary>
    Public Property ContentPageTitle As String
        Get
            Return m_ContentPageTitle
        End Get
        Set(value As String)
            ' The outgoing title is saved unless it is the EBT Activity History title. Setting
            ' "A", then "EBT Activity History", then "B" leaves the last title as "A", because the
            ' second change skips the save.
            If m_ContentPageTitle <> "EBT Activity History" Then
                m_lastContentPageTitle = m_ContentPageTitle
            End If
            m_ContentPageTitle = value
            RaisePropertyChanged("ContentPageTitle")
        End Set
    End Property

    ''' <summary>
    ''' Protected so subclasses can read the earlier title back; only the ContentPageTitle setter
    ''' writes it.
    ''' </summary>
    Protected m_lastContentPageTitle As String

#End Region

#Region "ContentPageImageResource Property"

    Private m_ContentPageImageResource As String

    Public Property ContentPageImageResource As String
        Get
            Return m_ContentPageImageResource
        End Get
        Set(value As String)
            m_ContentPageImageResource = value
            RaisePropertyChanged("ContentPageImageResource")
        End Set
    End Property


#End Region

#Region "ContentPageIsDirty Property"

    Private m_ContentPageIsDirty As Boolean

    Public Property ContentPageIsDirty As Boolean
        Get
            Return m_ContentPageIsDirty
        End Get
        Set(value As Boolean)
            m_ContentPageIsDirty = value
            RaisePropertyChanged("ContentPageIsDirty")
        End Set
    End Property

#End Region

#Region "OnNavigate Method"

    Protected Overridable Sub OnNavigate(ByVal NavigationPayload As NavigationPayload)

        ' Each navigation publishes False on SetContentPageIsDirtyEvent and sends
        ' NavigationManager's dirty page set to the family header.
        EventService.GetEvent(Of SetContentPageIsDirtyEvent).Publish(False)

        EventService.GetEvent(Of UpdateFamilyHeaderDirtyIndicator).Publish(NavigationManager.DirtyPages)

        ' The current applicant is published as Nothing when the payload names no shell, or any
        ' shell other than FamilySummary. OrElse makes sure the comparison only runs when Shell
        ' has a value.
        If Not NavigationPayload.Shell.HasValue OrElse NavigationPayload.Shell <> Shells.FamilySummary Then EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(Nothing)

        ShellNavigationPayload = NavigationPayload

    End Sub
#End Region

#Region "OnSetContentPageName Method"

    Protected Sub OnSetContentPageName(ByVal NewContentPageName As String)

        ' Like the other OnSet methods, this goes through the property setter so the change notice
        ' is raised.
        ContentPageName = NewContentPageName

    End Sub

#End Region

#Region "OnSetLoggedinUserName Method"

    Protected Sub OnSetLoggedinUserName(ByVal NewLoggedinUserName As String)

        LoggedinUserName = NewLoggedinUserName

        ' Only Nothing resets branding; an empty string keeps the current title and logo. The
        ' reset uses the configured title, or the fixed title when no configuration is loaded,
        ' plus the app-settings logo.
        If NewLoggedinUserName Is Nothing Then
            If SystemConfiguration.Current IsNot Nothing Then
                CurrentStateAgencyTitle = SystemConfiguration.Current.SystemTitle
            Else
                CurrentStateAgencyTitle = "Tormevo WIC"
            End If
            CurrentWicImagePath = ConfigurationManager.AppSettings("WicDefaultLogoPath")
        End If

    End Sub

#End Region

#Region "OnSetSelectedLocationName Method"

    Protected Sub OnSetSelectedLocationName(ByVal NewSelectedLocationName As String)

        SelectedLocationName = NewSelectedLocationName
        ' Each agency value replaces the title or logo only when a state agency is selected and
        ' that value is non-empty; otherwise the current branding stays.
        If AppUser.SelectedStateAgency IsNot Nothing AndAlso Not String.IsNullOrEmpty(AppUser.SelectedStateAgency.SystemTitle) Then
            CurrentStateAgencyTitle = AppUser.SelectedStateAgency.SystemTitle
        End If
        If AppUser.SelectedStateAgency IsNot Nothing AndAlso Not String.IsNullOrEmpty(AppUser.SelectedStateAgency.LogoPath) Then
            CurrentWicImagePath = AppUser.SelectedStateAgency.LogoPath
        End If
    End Sub


#End Region

#Region "OnSetContentPageTitle Method"

    Protected Sub OnSetContentPageTitle(ByVal NewContentPageTitle As String)

        ContentPageTitle = NewContentPageTitle

    End Sub

#End Region

#Region "OnSetContentPageId Method"

    Protected Sub OnSetContentPageId(ByVal NewContentPageId As String)

        ContentPageId = NewContentPageId

    End Sub

#End Region

#Region "OnSetContentPageImageResource Method"

    Protected Sub OnSetContentPageImageResource(ByVal NewContentPageImageResource As String)

        ContentPageImageResource = NewContentPageImageResource

    End Sub

#End Region

#Region "OnSetContentPageIsDirty Method"

    ''' <summary>
    ''' The setter raises the ContentPageIsDirty notice on every call, even when the value hasn't
    ''' changed.
    ''' </summary>
    Protected Sub OnSetContentPageIsDirty(ByVal NewContentPageIsDirtyValue As Boolean)

        If NewContentPageIsDirtyValue = True Then

            ContentPageIsDirty = True

        Else

            ContentPageIsDirty = False

        End If

    End Sub

#End Region

End Class
