Imports System.Windows.Input
Imports Tormevo.Model

Public Class DietaryContact
    Inherits ViewModelBase
    Implements ISavable

#Region "Private Members"

    Private m_Application As Model.Application
    Private m_DietaryContactContent As DietaryContactContent
    Private m_DietaryContactHistory As DietaryContactHistory
    Private m_DietaryContact As Model.DietaryContact

    Private m_ScanningDialogsVM As New ScanningDialogsControlVM
#End Region

    ''' <summary>
    ''' Default constructor for the dietary and health page
    ''' </summary>
    Public Sub New()
        ' With no argument, the page uses the application currently selected in the navigation
        ' manager.
        Me.New(ParticipantServicesNavigationManager.Current.CurrentApplication)
    End Sub

#Region "New"
    ''' <summary>
    ''' Instantiates the dietary and health page while maintaining a reference to the selected application
    ''' </summary>
    ''' <param name="SelectedApplicantion">Currently selected Application</param>
    Public Sub New(ByVal SelectedApplicantion As Tormevo.Model.Application)
        HelpLink = Help.Dietary_and_Health
        Initialize(SelectedApplicantion)
    End Sub

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Instantiates the dietary and health page for the specified Application
    ''' </summary>
    ''' <param name="SelectedApplication">Selected Application</param>
    Private Sub Initialize(ByVal SelectedApplication As Tormevo.Model.Application)
        Me.ListenforErrorChanges = True
        m_Application = SelectedApplication

        m_DietaryContact = m_Application.DietaryContact
        ' Both branches stamp the logged-in user and today's date. A contact already on the
        ' application is restamped each time the page opens, not only a new one.
        If Not m_DietaryContact Is Nothing Then
            m_DietaryContact.Individual = m_Application.Individual
            'work-around fix for NEW audit record generation (co-op only)
            m_DietaryContact.ContactStaffAppUser = Model.AppUser.LoggedInUser
            m_DietaryContact.ContactDate = Model.TormevoDate.Today
        Else
            ' A new contact still needs the individual, because the telehealth checks below
            ' read its ID.
            m_DietaryContact = New Model.DietaryContact() With {.Individual = m_Application.Individual}
            m_DietaryContact.ContactStaffAppUser = Model.AppUser.LoggedInUser
            m_DietaryContact.ContactDate = Model.TormevoDate.Today
        End If
        ' Content and history share one contact object and one scanning dialogs view model, so
        ' documents added in either show in both.
        m_DietaryContactContent = New DietaryContactContent(m_DietaryContact, m_ScanningDialogsVM)
        m_DietaryContactHistory = New DietaryContactHistory(m_DietaryContact, m_ScanningDialogsVM)

        ' Content gets this page's message box so its messages appear on the top-level page.
        Me.MessageBoxVM = New MessageBoxVM
        m_DietaryContactContent.MessageBoxVM = Me.MessageBoxVM

        AddHandler m_DietaryContactContent.OnDietaryContactSave, AddressOf OnDietaryContactSave
        AddHandler m_DietaryContactContent.OnValidation, AddressOf OnValidation

        ' The telehealth data type field is already set here because field initializers run
        ' before the constructor body.
        IsIndividualTelehealthDataAvailable = TelehealthPortalData.IsTelehealthDataAvailableForIndividual(m_DietaryContact.Individual.ID, m_TelehealthDataType)
        IsTelehealthDocumentsAvailable = TelehealthPortalData.IsTelehealthDocumentsAvailableForIndividual(m_DietaryContact.IndividualID, m_TelehealthDataType)
    End Sub

#End Region

#Region "DietaryContactContent/History"
    ''' <summary>
    ''' Gets the Dietary and Health page containing the follow-up question.
    ''' </summary>
    ''' <value>Detail page containing the follow-up question</value>
    Public ReadOnly Property DietaryContactContent As DietaryContactContent
        Get
            Return m_DietaryContactContent
        End Get
    End Property

    ''' <summary>
    ''' Gets the Dietary and Health page containing all previous answers and questions.
    ''' </summary>
    ''' <value>Detail page containing all previous answers and questions.</value>
    Public ReadOnly Property DietaryContactHistory As DietaryContactHistory
        Get
            Return m_DietaryContactHistory
        End Get
    End Property
#End Region

#Region "Validation"
    ''' <summary>
    ''' Handles propagation of NextStep event coming from the DietaryContactContent page.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnDietaryContactSave(ByVal sender As Object, ByVal e As EventArgs)
        ' Record the page update time before navigating forward, which moves away from this
        ' page.
        EventAggregatorservice.EventService.GetEvent(Of Events.SavePageUpdateTime).Publish(Nothing)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateForwardEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Propagates validation messages up to top level page
    ''' </summary>
    ''' <param name="ShowErrorSummary"></param>
    Private Sub OnValidation(ByVal ShowErrorSummary As Boolean)
        ' True shows the validation error summary on the top-level page, and False hides it.
        Me.IsValidationErrorSummaryVisible = ShowErrorSummary
    End Sub

#Region "Telehealth data import"
    Public Property IsIndividualTelehealthDataAvailable() As Boolean

    Public ReadOnly Property TelehealthPortalDataCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnShowTelehealthPortalPopup)
        End Get
    End Property

    Private m_TelehealthPortalDataPopup As TelehealthPortalDataPopup
    Public Property TelehealthPortalDataPopup As TelehealthPortalDataPopup
        Get
            Return m_TelehealthPortalDataPopup
        End Get
        Set(ByVal value As TelehealthPortalDataPopup)
            m_TelehealthPortalDataPopup = value
            RaisePropertyChanged("TelehealthPortalDataPopup")
        End Set
    End Property

    ''' <summary>
    ''' Each click builds a new popup and attaches the import handler to that instance. The
    ''' previous popup is replaced.
    ''' </summary>
    Private Sub OnShowTelehealthPortalPopup(Obj As Object)
        TelehealthPortalDataPopup = New TelehealthPortalDataPopup(m_TelehealthDataType) With {.ShowPopup = True}
        AddHandler TelehealthPortalDataPopup.TelehealthPortalDataImport, AddressOf OnImportTelehealthPortalData
    End Sub

    ''' <summary>
    ''' Imported portal data counts as an unsaved edit, so navigating away will show the
    ''' save-changes warning.
    ''' </summary>
    Private Sub OnImportTelehealthPortalData(PortalData As TelehealthPortalData)
        m_DietaryContactContent.ImportTelehealthData(PortalData)
        DietaryContactContent.PageIsDirty = True
    End Sub
#End Region

#End Region

#Region "charge ahead code for data collection - dietary and health page"
    Private ReadOnly m_TelehealthDataType As TelehealthDataType = TelehealthDataType.DietaryAndHealth
    Private m_AssessmentQuestions As List(Of AssessmentQuestion)
    Private m_AssessmentAnswers As List(Of AssessmentAnswer) = New List(Of AssessmentAnswer)

#End Region

#Region "All properties from the Dietary and health"
    ''' <summary>
    ''' Gets the collection of validation issues that need to be resolved before the 
    ''' top level page can be saved and the view model can be navigated away from.
    ''' </summary>
    ''' <value>A collection of strings that need to be resolved.</value>
    Public Overrides ReadOnly Property ValidationErrors() As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            Dim AllErrors As IEnumerable(Of Tuple(Of String, MessageType)) = MyBase.ValidationErrors
            ' This page's own errors come first, followed by the content page's errors. Saving
            ' and navigation stay blocked until both are resolved.
            AllErrors = AllErrors.Concat(m_DietaryContactContent.ValidationErrors)
            Return AllErrors
        End Get
    End Property

    ''' <summary>
    ''' Defines a page level dirty flag
    ''' This boolean is used by Tormevo.Clinic.Navigation.NavigationManager.ShowSaveChangesWarning
    ''' to control syncing when navigating away from the main view.
    ''' <remarks>Setting the property here should effectively set it on the lower level pages.</remarks>
    ''' </summary>
    ''' <value>TRUE indicates that there are unsaved edits in the user interface.
    ''' FALSE indicates that the current state of the user interface has been persisted to the service.</value>
    Public Overrides Property PageIsDirty() As Boolean
        Get
            ' Dirty state lives only on the content page, so unsaved edits made there are
            ' reported here without this page tracking its own flag.
            Return m_DietaryContactContent.PageIsDirty
        End Get
        Set(ByVal value As Boolean)
            ' Only False is passed down. Setting True here does nothing, so the import
            ' handlers set the content page's flag directly to mark changes.
            If value = False Then
                m_DietaryContactContent.PageIsDirty = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' When True, causes a page to be in read only mode.
    ''' </summary>
    ''' <value>It controls the state of the read only property</value>
    Overrides Property PageIsReadOnly() As Boolean
        Get
            Return m_PageIsReadOnly
        End Get
        Set(ByVal value As Boolean)
            m_PageIsReadOnly = value
            ' The content page may not exist yet when this is set. The value is stored here
            ' anyway, and the getter reads it from this page alone.
            If Not m_DietaryContactContent Is Nothing Then
                m_DietaryContactContent.PageIsReadOnly = value
            End If
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property


#End Region

#Region "Telehealth Portal Documents"
    Public Property IsTelehealthDocumentsAvailable As Boolean

    Private m_TelehealthPortalDocumentPopup As TelehealthPortalDocumentPopup
    Public Property TelehealthPortalDocumentPopup As TelehealthPortalDocumentPopup
        Get
            Return m_TelehealthPortalDocumentPopup
        End Get
        Set(ByVal value As TelehealthPortalDocumentPopup)
            m_TelehealthPortalDocumentPopup = value
            RaisePropertyChanged("TelehealthPortalDocumentPopup")
        End Set
    End Property

    Public ReadOnly Property TelehealthPortalDocumentsCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnShowTelehealthPortalDocumentPopup)
        End Get
    End Property

#End Region


#Region "Saving"

    ''' <summary>
    ''' Validates the dietary and health page.
    ''' </summary>
    ''' <returns>True if valid, false otherwise.</returns>
    Public Function Validate() As Boolean Implements ISavable.Validate
        ' Validation and saving are both handled by the content page, which owns the entered
        ' data.
        Return m_DietaryContactContent.Validate()
    End Function

    ''' <summary>
    ''' Saves the dietary and health page.
    ''' </summary>
    ''' <returns>True if successful save, false otherwise.</returns>
    Public Function Save() As Boolean Implements ISavable.Save
        Return m_DietaryContactContent.Save
    End Function

#End Region

#Region "Unload"
    ''' <summary>
    ''' Each click builds a new document popup for the current individual and attaches the
    ''' import handler to it.
    ''' </summary>
    Private Sub OnShowTelehealthPortalDocumentPopup(Obj As Object)
        TelehealthPortalDocumentPopup = New TelehealthPortalDocumentPopup(m_TelehealthDataType, 0, m_DietaryContact.IndividualID) With {.ShowPopup = True}
        AddHandler TelehealthPortalDocumentPopup.TelehealthContactScannedDocumentImport, AddressOf OnImportTelehealthDocuments
    End Sub

    Private Sub OnImportTelehealthDocuments(ScannedDocuments As List(Of ContactScannedDocument))
        ' An empty selection leaves the documents and the dirty flag unchanged.
        If ScannedDocuments.Any Then
            ' Documents are merged into the contact's collection, which is the same one the
            ' content and history pages use.
            m_DietaryContact.ScannedDocuments.MergeRange(ScannedDocuments)
            DietaryContactContent.PageIsDirty = True
        End If
    End Sub

    ''' <summary>
    ''' Clearing resources for Dietary contact page
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Unload()
        ' Isolated storage files are cleared first, then the in-memory scanned documents, and
        ' the base unload runs last.
        Services.FileService.Current.ClearIsolatedStorageFiles()
        ' The contact may have no document collection, so it is checked before clearing.
        If m_DietaryContact.ScannedDocuments IsNot Nothing AndAlso m_DietaryContact.ScannedDocuments.Count > 0 Then
            m_DietaryContact.ScannedDocuments.Clear()
        End If
        MyBase.Unload()
    End Sub

#End Region


End Class
