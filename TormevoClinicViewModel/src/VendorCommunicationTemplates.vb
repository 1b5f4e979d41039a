' Backs a screen for managing vendor communication templates: Word .docx files held by a
' document-generation web service, each described by a template record in the model. Choosing a
' template type loads that type's templates, and choosing a template fills the last-modified
' labels and sets IsTemplateSelected. Download writes the selected template's bytes to a path
' picked in a save dialog. Update sends a new file under the selected template's existing location
' and then saves the record again. Upload validates the new name, description and type, rejects
' duplicate names and file names, sends the file and then adds a new record.
Imports Tormevo.Common
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Windows.Input

Public Class VendorCommunicationTemplates
    Inherits ViewModelBase

#Region "Public Props"

    Private m_TemplateTypes As List(Of VendorCommunicationTemplateType)
    Public Property TemplateTypes As List(Of VendorCommunicationTemplateType)
        Get
            Return m_TemplateTypes
        End Get
        Set(ByVal value As List(Of VendorCommunicationTemplateType))
            m_TemplateTypes = value
            RaisePropertyChanged("TemplateTypes")
        End Set
    End Property

    Private m_SelectedTemplateType As VendorCommunicationTemplateType
    Public Property SelectedTemplateType() As VendorCommunicationTemplateType
        Get
            Return m_SelectedTemplateType
        End Get
        Set(value As VendorCommunicationTemplateType)
            m_SelectedTemplateType = value
            ' Every type change reloads Templates from the model, filtered by the type's ID. The
            ' ID is read without a null check, so this setter expects a non-null type.
            Templates = Model.VendorCommunication.GetCommunicationTemplatesByType(m_SelectedTemplateType.ID)
            RaisePropertyChanged("SelectedTemplateType")
        End Set
    End Property

    Private m_SelectedNewTemplateType As VendorCommunicationTemplateType
    Public Property SelectedNewTemplateType() As VendorCommunicationTemplateType
        Get
            Return m_SelectedNewTemplateType
        End Get
        Set(value As VendorCommunicationTemplateType)
            m_SelectedNewTemplateType = value
            ' The same three-part test is repeated in the name, description and type setters, so
            ' the flag stays current whichever of them changes last. For example, if the name is
            ' "Welcome" and the description is blank, the flag is False until a description is
            ' typed.
            IsNewTemplateSelected = (Not String.IsNullOrWhiteSpace(m_NewTemplateName) AndAlso
                                    Not String.IsNullOrWhiteSpace(m_NewTemplateDescription) AndAlso
                                    m_SelectedNewTemplateType IsNot Nothing)
            RaisePropertyChanged("SelectedNewTemplateType")
        End Set
    End Property

    Private m_Templates As List(Of VendorCommunicationTemplate)
    Public Property Templates As List(Of VendorCommunicationTemplate)
        Get
            Return m_Templates
        End Get
        Set(ByVal value As List(Of VendorCommunicationTemplate))
            m_Templates = value
            RaisePropertyChanged("Templates")
        End Set
    End Property

    Private m_SelectedTemplate As VendorCommunicationTemplate
    Public Property SelectedTemplate() As VendorCommunicationTemplate
        Get
            Return m_SelectedTemplate
        End Get
        Set(value As VendorCommunicationTemplate)
            m_SelectedTemplate = value

            If value IsNot Nothing Then
                ' The label and its value go on separate lines, for example "Last Modified:" and
                ' then the short date on the next line.
                LastModifiedDate = "Last Modified:" & vbNewLine + value.LastModifiedDate.ToShortDateString
                ' The editor's full name comes from a user lookup on LastModifiedByAppUserID each
                ' time a template is selected.
                LastModifiedName = "Modified By:" & vbNewLine + AppUser.GetUser(value.LastModifiedByAppUserID).FullName

            Else
                LastModifiedDate = "Last Modified:"
                LastModifiedName = "Modified By:"
            End If

            ' Clearing the selection resets both labels to their bare captions and sets this flag
            ' to False.
            IsTemplateSelected = value IsNot Nothing
            RaisePropertyChanged("SelectedTemplate")

        End Set
    End Property

    Private m_LastModifiedDate As String = "Last Modified: "
    Public Property LastModifiedDate As String
        Get
            Return m_LastModifiedDate
        End Get
        Set(ByVal value As String)
            m_LastModifiedDate = value
            RaisePropertyChanged("LastModifiedDate")
        End Set
    End Property
    Private m_IsTemplateSelected As Boolean
    Public Property IsTemplateSelected As Boolean
        Get
            Return m_IsTemplateSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsTemplateSelected = value
            RaisePropertyChanged("IsTemplateSelected")
        End Set
    End Property

    Private m_UpdateFilePath As String
    Public Property UpdateFilePath() As String
        Get
            Return m_UpdateFilePath
        End Get
        Set(ByVal value As String)
            m_UpdateFilePath = value
            RaisePropertyChanged("UpdateFilePath")
        End Set
    End Property

    Private m_LastModifiedName As String = "Modified By: "
    Public Property LastModifiedName As String
        Get
            Return m_LastModifiedName
        End Get
        Set(ByVal value As String)
            m_LastModifiedName = value
            RaisePropertyChanged("LastModifiedName")
        End Set
    End Property

    Private m_NewTemplateName As String
    Public Property NewTemplateName() As String
        Get
            Return m_NewTemplateName
        End Get
        Set(ByVal value As String)
            m_NewTemplateName = value
            IsNewTemplateSelected = (Not String.IsNullOrWhiteSpace(m_NewTemplateName) AndAlso
                                    Not String.IsNullOrWhiteSpace(m_NewTemplateDescription) AndAlso
                                    m_SelectedNewTemplateType IsNot Nothing)
            RaisePropertyChanged("NewTemplateName")
        End Set
    End Property

    Private m_NewTemplateDescription As String
    Public Property NewTemplateDescription() As String
        Get
            Return m_NewTemplateDescription
        End Get
        Set(ByVal value As String)
            m_NewTemplateDescription = value
            IsNewTemplateSelected = (Not String.IsNullOrWhiteSpace(m_NewTemplateName) AndAlso
                                    Not String.IsNullOrWhiteSpace(m_NewTemplateDescription) AndAlso
                                    m_SelectedNewTemplateType IsNot Nothing)
            RaisePropertyChanged("NewTemplateDescription")
        End Set
    End Property

    Private m_IsNewTemplateSelected As Boolean
    Public Property IsNewTemplateSelected() As Boolean
        Get
            Return m_IsNewTemplateSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsNewTemplateSelected = value
            RaisePropertyChanged("IsNewTemplateSelected")
        End Set
    End Property

    Private m_NewTemplatePath As String
    Public Property NewTemplatePath() As String
        Get
            Return m_NewTemplatePath
        End Get
        Set(ByVal value As String)
            m_NewTemplatePath = value
            RaisePropertyChanged("NewTemplatePath")
        End Set
    End Property

    Private m_UploadFilePopup As UploadFilePopup
    Public Property UploadFilePopup As UploadFilePopup
        Get
            Return m_UploadFilePopup
        End Get
        Set(ByVal value As UploadFilePopup)
            m_UploadFilePopup = value
            RaisePropertyChanged("UploadFilePopup")
        End Set
    End Property

#End Region

#Region " Commands "
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property DownloadCommand As ICommand
        Get
            ' The command can run only while SecurityManager grants VendorManage_Edit. Update and
            ' Upload are gated by the same check.
            Return New RelayCommand(AddressOf OnDownload, Function() SecurityManager.HasAccess(SecuredAction.VendorManage_Edit, True))
        End Get
    End Property

    Public ReadOnly Property UpdateCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnUpdate, Function() SecurityManager.HasAccess(SecuredAction.VendorManage_Edit, True))
        End Get
    End Property

    Public ReadOnly Property UploadCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnUpload, Function() SecurityManager.HasAccess(SecuredAction.VendorManage_Edit, True))
        End Get
    End Property

#End Region

#Region "Private Methods"
    Private Sub Initialize()
        Me.HelpLink = Help.Manage_Communication_Templates

        ' The type list is copied from the current configuration once, when the view model is
        ' built.
        Me.TemplateTypes = Configuration.Current.CommunicationTemplateTypes.ToList()

    End Sub

    Private Sub OnSave(ByVal value As Object)
        ClearAllValidationErrors()
        If IsValid Then
            Try

            Catch ex As Exception
                Throw
            End Try
        Else
            ' When validation fails, the error summary is shown and nothing is saved.
            IsValidationErrorSummaryVisible = True
            RaisePropertyChanged()
        End If
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        ' Navigation back is requested by publishing the event with no payload, so this view model
        ' does not need to know about the previous page.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub OnDownload(ByVal value As Object)
        Dim FileName As String
        ' The dialog suggests the file-name part of the selected template's Location. A template
        ' must therefore be selected before this runs.
        FileName = MessageBoxHelper.ShowSaveFileDialog("Download Template", Nothing, Nothing, IO.Path.GetFileName(m_SelectedTemplate.Location), Nothing, Nothing)

        ' A blank result from the dialog ends the method without downloading anything.
        If Not String.IsNullOrWhiteSpace(FileName) Then
            Try
                DownloadDocXFile(FileName)
                PostStatusMessage(String.Format(StringTable.Vendor.ValidationErrorMessages.DownloadedTemplateOK, m_SelectedTemplate.Name))
            Catch ex As Exception
                ' Any failure in the download is reported in the status bar with a beep, so it is
                ' not passed on to the caller.
                Beep()
                PostStatusMessage(ex.Message)
            End Try
        End If
    End Sub

    Private Sub DownloadDocXFile(ByVal DownloadPath As String)
        ' The loading flag is cleared in the Finally block, so it resets on both success and
        ' failure.
        IsPageLoading = True

        'Base Web Call 
        Dim service = New DocumentGenerationDataService.DocumentGenerationDataServiceClient("WSHttpBinding_IDocumentGenerationDataService")
        Try

        'Authentication
#Disable Warning BC40000
        ' The endpoint's existing ClientCredentials behavior is removed before the one from
        ' DataServiceBase is added. The behavior collection is keyed by type, so adding a second
        ' behavior of the same type would throw.
        Dim cred = service.ChannelFactory.Endpoint.Behaviors.Find(Of ServiceModel.Description.ClientCredentials)
        service.ChannelFactory.Endpoint.Behaviors.Remove(cred)
#Enable Warning BC40000

        Dim ModelBase As New DataServiceBase
        service.ChannelFactory.Endpoint.Behaviors.Add(ModelBase.GetClientCredentials(True))

        ' The service returns the whole file as a single byte array, looked up by the template's
        ' stored Location.
        Dim tbytes = service.DownloadWordTemplate(m_SelectedTemplate.Location)

        ' FileMode.Create overwrites any file already at the chosen path.
        Using FS As New System.IO.FileStream(DownloadPath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            FS.Write(tbytes, 0, tbytes.Length)
            FS.Close()
        End Using
        ' On success the channel is closed normally. On any error the Catch block aborts it and
        ' rethrows, so OnDownload can show the message.
        service.Close()
        Catch
            service.Abort()
            Throw
        Finally
            IsPageLoading = False
        End Try

    End Sub

    Private Sub OnUpdate(ByVal value As Object)
        Dim FileName As String
        FileName = MessageBoxHelper.ShowOpenFileDialog("Upload Template", "docx", "DocX files (*.docx)|*.docx", Nothing, Nothing, Nothing)

        If Not String.IsNullOrWhiteSpace(FileName) Then
            Try
                ' The new file is sent under the selected template's existing Location, so it
                ' replaces the stored file and the record keeps pointing to the same name.
                Dim Result As Boolean = UploadDocXFile(FileName, m_SelectedTemplate.Location)
                If Result = True Then
                    ' The record is saved only after the service reports that the upload
                    ' succeeded.
                    Model.VendorCommunication.AddOrUpdateVendorCommunicationTemplate(m_SelectedTemplate)
                    PostStatusMessage("Template Update Complete")
                    ' The record is re-read by name so the labels show the modified date and user
                    ' that the save just stored. The field is assigned directly, so the labels are
                    ' updated by hand here.
                    m_SelectedTemplate = Model.VendorCommunication.GetCommunicationTemplateByName(m_SelectedTemplate.Name)
                    LastModifiedDate = "Last Modified:" & vbNewLine + m_SelectedTemplate.LastModifiedDate.ToShortDateString
                    LastModifiedName = "Modified By:" & vbNewLine + AppUser.GetUser(m_SelectedTemplate.LastModifiedByAppUserID).FullName
                Else
                    ' A False result from the service leaves the record untouched and only posts a
                    ' message.
                    PostStatusMessage(StringTable.VendorTemplates.InformationalMessages.TemplateUpdate)
                End If
            Catch ex As Exception
                Beep()
                PostStatusMessage(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads the local file into memory, sends the bytes to the document service under UploadName,
    ''' and returns the service's own success flag. Read or service errors propagate to the caller
    ''' after the loading flag is cleared.
    ''' </summary>
    Private Function UploadDocXFile(ByVal UploadPath As String, UploadName As String) As Boolean
        IsPageLoading = True
        Try

        Dim TBytes() As Byte

        TBytes = FileStorage.ReadFile(UploadPath)

        Dim Service As IDocumentGenerationDataService = DataServicesFactory.GetDocumentGenerationDataService()
        Return Service.UploadWordTemplate(TBytes, UploadName)
        Finally
            IsPageLoading = False
        End Try
    End Function

    Private Sub OnUpload(ByVal value As Object)

        ClearAllValidationErrors()
        ' The order is required fields, then the duplicate-name check, then the file dialog, so no
        ' file is picked for a template that would be rejected by name; a picked file whose name an
        ' existing template's stored file has is rejected after the dialog.
        If Validate() Then

            Dim ExistingTemplates As List(Of VendorCommunicationTemplate)
            ExistingTemplates = Model.VendorCommunication.GetCommunicationTemplatesByType(m_SelectedNewTemplateType.ID)
            ' Names are compared after upper-casing and trimming, so " welcome" clashes with
            ' "WELCOME". Only templates of the selected new type are checked.
            If ExistingTemplates.Where(Function(_T) _T.Name.ToUpper().Trim() = NewTemplateName.ToUpper().Trim()).Count() > 0 Then
                AddValidationError("NewTemplateName", StringTable.Vendor.ValidationErrorMessages.ExistingTemplate, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
                Exit Sub
            End If

            Dim FileName As String

            FileName = MessageBoxHelper.ShowOpenFileDialog("Upload New Template", "docx", "DocX files (*.docx)|*.docx", Nothing, Nothing, Nothing)

            If Not String.IsNullOrWhiteSpace(FileName) Then

                ' A file named like an existing template's stored file would overwrite it, so it is refused.
                If DataServicesFactory.GetVendorDataservice().GetVendorCommunicationTemplates().Any(Function(_T) String.Equals(_T.Location, IO.Path.GetFileName(FileName), StringComparison.OrdinalIgnoreCase)) Then
                    AddValidationError("NewTemplateName", StringTable.Vendor.ValidationErrorMessages.ExistingTemplate, MessageType.Erratum)
                    IsValidationErrorSummaryVisible = True
                    Exit Sub
                End If

                Try

                    ' Only the file name is kept, without its folder. For example,
                    ' C:\Docs\Intro.docx is stored and recorded as Intro.docx, which is the same
                    ' string the duplicate check above tests.
                    If Not UploadDocXFile(FileName, IO.Path.GetFileName(FileName)) Then
                        PostStatusMessage("Template Upload Failed")
                        Exit Sub
                    End If
                    ' The record is created only after the file upload succeeds. A failed upload
                    ' therefore leaves no record pointing to a missing file.
                    Dim NewTemplate = New VendorCommunicationTemplate

                    NewTemplate.ctVendorCommunicationTemplateTypeID = Me.SelectedNewTemplateType.ID
                    NewTemplate.Name = m_NewTemplateName
                    NewTemplate.Description = m_NewTemplateDescription
                    NewTemplate.Location = IO.Path.GetFileName(FileName)
                    ' New templates always start active and not print-only.
                    NewTemplate.PrintOnly = False
                    NewTemplate.IsActive = True
                    Model.VendorCommunication.AddOrUpdateVendorCommunicationTemplate(NewTemplate)

                    PostStatusMessage("Template Upload Complete")

                Catch ex As Exception
                    Beep()
                    PostStatusMessage(ex.Message)
                End Try

            End If
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

    ''' <summary>
    ''' Marks the page dirty. Nothing else here sets PageIsDirty.
    ''' </summary>
    Private Sub EnableSaveButton()
        PageIsDirty = True
    End Sub

    ''' <summary>
    ''' Runs every check instead of stopping at the first failure, so the summary lists all missing
    ''' fields together. Each error is filed under the "NewTemplate" key.
    ''' </summary>
    Private Function Validate() As Boolean
        Dim FlagValidation As Boolean = True

        ' This check only tests length, so a name of "   " passes here, while
        ' IsNewTemplateSelected treats it as blank.
        If NewTemplateName IsNot Nothing AndAlso NewTemplateName.Length > 0 Then
        Else
            FlagValidation = False
            AddValidationError("NewTemplate", StringTable.VendorTemplates.ValidationErrorMessages.Name, MessageType.Erratum)
        End If

        If NewTemplateDescription IsNot Nothing AndAlso NewTemplateDescription.Length > 0 Then
        Else
            FlagValidation = False
            AddValidationError("NewTemplate", StringTable.VendorTemplates.ValidationErrorMessages.Description, MessageType.Erratum)
        End If

        If SelectedNewTemplateType Is Nothing Then
            FlagValidation = False
            AddValidationError("NewTemplate", StringTable.VendorTemplates.ValidationErrorMessages.TemplateType, MessageType.Erratum)
        End If

        Return FlagValidation
    End Function

#End Region

#Region "Constructor"
    ''' <summary>
    ''' The template-type list and help link are set up at construction, and no template type or
    ''' template is selected at this point.
    ''' </summary>
    Public Sub New()
        Initialize()

    End Sub

#End Region

End Class
