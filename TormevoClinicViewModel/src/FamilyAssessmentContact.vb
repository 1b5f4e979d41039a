''' <summary>
''' Drives the family assessment contact page for one family, pairing a content view model that
''' edits the contact with a history view model for the same contact. Initialize picks or creates
''' the contact and wires both children. It gives the content the page's MessageBoxVM, subscribes to
''' the content's save and validation events, and looks up whether telehealth data and documents
''' exist for the family. Validate and Save are delegated to the content, while PageIsDirty and
''' ValidationErrors merge the page's own state with the content's. A completed content save
''' publishes a page-update-time event and then a navigate-forward event. The telehealth commands
''' open popups, and data imported from the data popup is handed to the content.
''' </summary>
Public Class FamilyAssessmentContact

    Inherits ViewModelBase
    Implements ISavable

#Region "Declarations"
    Private m_Family As Model.Family
    Private m_FamilyAssessmentContactContent As FamilyAssessmentContactContent
    Private m_FamilyAssessmentContactHistory As FamilyAssessmentContactHistory
    Private m_FamilyAssessmentContact As Model.FamilyAssessmentContact
    Private m_TelehealthPortalDocumentPopup As TelehealthPortalDocumentPopup
    ''' <summary>
    ''' Telehealth category used for both availability lookups and for the documents popup; the data
    ''' popup is given the same FamilyAssessment value directly.
    ''' </summary>
    Private ReadOnly m_TelehealthDataType As Model.TelehealthDataType = Model.TelehealthDataType.FamilyAssessment
    Private m_TelehealthPortalDataPopup As TelehealthPortalDataPopup
#End Region 'Declarations


#Region "Constructors"
    ''' <summary>
    ''' Uses the navigation manager's current family, then clears PageIsDirty after initialization.
    ''' Through the override below, this also clears the content view model's flag, so the page
    ''' opens clean.
    ''' </summary>
    Public Sub New()

        Me.New(ParticipantServicesNavigationManager.Current.CurrentFamily)
        PageIsDirty = False

    End Sub


    Public Sub New(ByVal SelectedFamily As Model.Family)
        MyBase.New()
        HelpLink = Help.Family_Assessment
        Me.Initialize(SelectedFamily)

    End Sub
#End Region 'Constructors


#Region "Properties"
    Public ReadOnly Property FamilyAssessmentContactContent As FamilyAssessmentContactContent
        Get
            Return m_FamilyAssessmentContactContent
        End Get
    End Property

    Public ReadOnly Property FamilyAssessmentContactHistory As FamilyAssessmentContactHistory
        Get
            Return m_FamilyAssessmentContactHistory
        End Get
    End Property

    ''' <summary>
    ''' A Boolean Value Determining the Availibilty of a Family's Telehealth Document(s).
    ''' </summary>
    Public Property IsTelehealthDocumentsAvailable As Boolean

    Public Property TelehealthPortalDocumentPopup As TelehealthPortalDocumentPopup
        Get
            Return m_TelehealthPortalDocumentPopup
        End Get
        Set(value As TelehealthPortalDocumentPopup)
            m_TelehealthPortalDocumentPopup = value
            RaisePropertyChanged("TelehealthPortalDocumentPopup")
        End Set
    End Property

    Public ReadOnly Property TelehealthPortalDocumentsCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnShowTelehealthPortalDocumentPopup)
        End Get
    End Property


#End Region 'Properties


#Region "Methods"
    Private Sub Initialize(ByVal SelectedFamily As Model.Family)
        ListenforErrorChanges = True
        m_Family = SelectedFamily
        Dim contact As Model.FamilyAssessmentContact
        ' The family's existing contact is reused unless a living individual has an
        ' open application dated after that contact's date. In that case, or when
        ' there is no contact, a new one is started.
        If m_Family.FamilyAssessmentContact IsNot Nothing AndAlso Not m_Family.LivingIndividuals.Any(Function(_I) _I.Application.ApplicationStatusID = Model.ApplicationStatusType.Open AndAlso _I.Application.ApplicationDate > m_Family.FamilyAssessmentContact.ContactDate) Then
            contact = m_Family.FamilyAssessmentContact
            contact.Family = m_Family
            ' A reused contact is stamped with the logged-in user and today's date, replacing the
            ' values it was loaded with. A new contact gets the same stamp, so either way the page
            ' starts with the current user and today.
            contact.ContactStaffAppUser = Model.AppUser.LoggedInUser
            contact.ContactDate = Model.TormevoDate.Today
        Else
            contact = New Model.FamilyAssessmentContact With {.Family = m_Family}
            contact.ContactStaffAppUser = Model.AppUser.LoggedInUser
            contact.ContactDate = Model.TormevoDate.Today
        End If
        ' Content and history receive the same contact object, so each sees changes made through
        ' the other.
        m_FamilyAssessmentContactContent = New FamilyAssessmentContactContent(contact, m_Family)
        m_FamilyAssessmentContactHistory = New FamilyAssessmentContactHistory(contact)
        ' A fresh MessageBoxVM is shared with the content, so prompts the content raises go
        ' through this page's message box.
        Me.MessageBoxVM = New MessageBoxVM()
        m_FamilyAssessmentContactContent.MessageBoxVM = Me.MessageBoxVM
        ' Handlers are attached once, here. The content reports completed saves and whether the
        ' validation error summary should be shown.
        AddHandler m_FamilyAssessmentContactContent.OnFamilyAssessmentContactSave, AddressOf OnFamilyAssessmentContactSave

        AddHandler m_FamilyAssessmentContactContent.OnValidation, AddressOf OnValidation

        ' Both flags are computed only here, from the family ID. They are auto-properties with no
        ' change notification, so they keep these values for the life of this instance.
        IsTelehealthDataAvailable = Model.TelehealthPortalData.IsTelehealthDataAvailableForFamily(m_Family.ID, m_TelehealthDataType)
        IsTelehealthDocumentsAvailable = Model.TelehealthPortalData.IsTelehealthDocumentsAvailableForFamily(m_Family.ID, m_TelehealthDataType)
    End Sub

    Private Sub OnFamilyAssessmentContactSave(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs after the content reports a save. The page update time event is published before
        ' the navigate-forward event, both with no payload.
        EventAggregatorservice.EventService.GetEvent(Of Events.SavePageUpdateTime).Publish(Nothing)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateForwardEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' The content decides whether the error summary is visible; the page only mirrors that choice.
    ''' </summary>
    Private Sub OnValidation(ShowErrorSummary As Boolean)
        IsValidationErrorSummaryVisible = ShowErrorSummary
    End Sub
#End Region 'Methods


#Region "CommandMethods"

    ''' <summary>
    ''' A Boolean Value Determining the Availibilty of a Family's Telehealth Detail(s).
    ''' </summary>
    Public Property IsTelehealthDataAvailable As Boolean


    Public ReadOnly Property TelehealthPortalDataCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnShowTelehealthPortalDataPopup)
        End Get
    End Property

    Public Property TelehealthPortalDataPopup As TelehealthPortalDataPopup
        Get
            Return m_TelehealthPortalDataPopup
        End Get
        Set(value As TelehealthPortalDataPopup)
            m_TelehealthPortalDataPopup = value
            RaisePropertyChanged("TelehealthPortalDataPopup")
        End Set
    End Property


    ''' <summary>
    ''' Each execution builds a new, already open popup and attaches the import handler to that
    ''' instance, replacing the property value. The setter's notification lets the view bind to the
    ''' new popup.
    ''' </summary>
    Private Sub OnShowTelehealthPortalDataPopup(ByVal Obj As Object)
        Me.TelehealthPortalDataPopup = New TelehealthPortalDataPopup(Model.TelehealthDataType.FamilyAssessment) With {.ShowPopup = True}
        AddHandler Me.TelehealthPortalDataPopup.TelehealthPortalDataImport, AddressOf OnImportTelehealthPortalData
    End Sub

    Private Sub OnShowTelehealthPortalDocumentPopup(ByVal Obj As Object)
        ' Opened for this family's documents with the page's telehealth category; unlike the data
        ' popup, it gets no import handler.
        Me.TelehealthPortalDocumentPopup = New TelehealthPortalDocumentPopup(m_TelehealthDataType, m_Family.ID, 0) With {.ShowPopup = True}
    End Sub

    ''' <summary>
    ''' Imported portal data goes straight to the content, which applies it to the contact being
    ''' edited.
    ''' </summary>
    Private Sub OnImportTelehealthPortalData(PortalData As Model.TelehealthPortalData)
        m_FamilyAssessmentContactContent.ImportTelehealthData(PortalData)
    End Sub

    ''' <summary>
    ''' The page's own errors come first, followed by the content's. Concat is lazy, so both sources
    ''' are read when the result is enumerated, not when the property is read.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim errors = MyBase.ValidationErrors
            errors = errors.Concat(m_FamilyAssessmentContactContent.ValidationErrors)
            Return errors
        End Get
    End Property

    ''' <summary>
    ''' The page is dirty if either it or the content is dirty. Setting True marks only the page,
    ''' while setting False clears both. For example, with only the content dirty the getter returns
    ''' True, and after assigning False it returns False.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            Return MyBase.PageIsDirty OrElse m_FamilyAssessmentContactContent.PageIsDirty
        End Get
        Set(value As Boolean)
            If Not value Then
                m_FamilyAssessmentContactContent.PageIsDirty = False
            End If
            MyBase.PageIsDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Both ISavable members return the content's result unchanged; the page adds no checks of its
    ''' own.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        Return m_FamilyAssessmentContactContent.Validate()
    End Function

    Public Function Save() As Boolean Implements ISavable.Save
        Return m_FamilyAssessmentContactContent.Save()
    End Function


#End Region 'CommandMethods
End Class
