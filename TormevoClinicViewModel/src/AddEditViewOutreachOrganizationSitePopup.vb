''' <summary>
''' Popup that adds, edits or views one site of an outreach organization.
''' </summary>
Public Class AddEditViewOutreachOrganizationSitePopup
    Inherits ViewModelBase

    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()

    Private m_Parent As AddEditViewOutreachOrganization

    ''' <summary>A new site when Site is Nothing; otherwise the given site with its contact persons and hours.</summary>
    Public Sub New(Parent As AddEditViewOutreachOrganization, Optional Site As Tormevo.Model.OutreachOrganizationSite = Nothing,
                   Optional ContactPersons As List(Of OutreachOrganizationContactPerson) = Nothing,
                   Optional HoursOfOperations As List(Of Tormevo.Model.OutreachOrganizationHoursOfOperation) = Nothing)
        m_Parent = Parent
        m_IsNew = Site Is Nothing
        m_OutreachOrganizationSite = If(Site Is Nothing, New OutreachOrganizationSite(New Tormevo.Model.OutreachOrganizationSite), New OutreachOrganizationSite(Site))
        If ContactPersons IsNot Nothing Then m_OutreachOrganizationSite.OutreachOrganizationContactPersons = ContactPersons
        If HoursOfOperations IsNot Nothing Then m_OutreachOrganizationSite.OutreachOrganizationHoursOfOperations = HoursOfOperations
    End Sub

    Private m_OutreachOrganizationSite As OutreachOrganizationSite
    ''' <summary>The site being added or edited, as the organization's site list holds it.</summary>
    Public ReadOnly Property OutreachOrganizationSite As OutreachOrganizationSite
        Get
            Return m_OutreachOrganizationSite
        End Get
    End Property

    Private m_IsNew As Boolean
    Public Property IsNew As Boolean
        Get
            Return m_IsNew
        End Get
        Set(value As Boolean)
            m_IsNew = value
            RaisePropertyChanged("IsNew")
        End Set
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
End Class
