' Prepares and sends one templated e-mail from a communication queue entry. The constructor stores
' the template, queue entry and addresses, then Initialize picks a mail-merge routine from the
' queue entry's functional area and stores the merged XAML document. The view binds to the
' properties and to three commands. Send turns the XAML into HTML by literal string replacement,
' mails it, reports the outcome through the event aggregator and, on success, navigates back.
' Cancel only navigates back, and Edit Template navigates to template management for the current
' template.
Imports Tormevo.Model
Imports Tormevo.Framework.Network
Imports System.Net.Mail
Imports System.Windows.Input
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.EventAggregatorservice

Public Class SendEmailPopup
    Inherits ViewModelBase

#Region "Class Properties and Private Members"

    ''' <summary>
    ''' Holds the merged XAML. SendEmail rewrites the backing field in place without a change
    ''' notification, so after a send attempt it holds the HTML text.
    ''' </summary>
    Public Property DocumentXaml() As String
        Get
            Return m_DocumentXaml
        End Get
        Set(ByVal value As String)
            m_DocumentXaml = value
            RaisePropertyChanged("DocumentXaml")
        End Set
    End Property
    Private m_DocumentXaml As String

    Public Property EmailSubject() As String
        Get
            Return m_EmailSubject
        End Get
        Set(ByVal value As String)
            m_EmailSubject = value
            RaisePropertyChanged("EmailSubject")
        End Set
    End Property
    Private m_EmailSubject As String

    Public Property EmailTo() As String
        Get
            Return m_EmailTo
        End Get
        Set(ByVal value As String)
            m_EmailTo = value
            RaisePropertyChanged("EmailTo")
        End Set
    End Property
    Private m_EmailTo As String

    Public Property EmailFrom() As String
        Get
            Return m_EmailFrom
        End Get
        Set(ByVal value As String)
            m_EmailFrom = value
            RaisePropertyChanged("EmailFrom")
        End Set
    End Property
    Private m_EmailFrom As String

    Public Property CommTemplate() As CommunicationTemplate
        Get
            Return m_CommTemplate
        End Get
        Set(ByVal value As CommunicationTemplate)
            m_CommTemplate = value
            RaisePropertyChanged("CommTemplate")
        End Set
    End Property
    ''' <summary>
    ''' Defaults to an empty instance, so the parameterless constructor leaves a non-null template
    ''' but no merged document.
    ''' </summary>
    Private m_CommTemplate As New CommunicationTemplate

    Public Property Queue() As CommunicationQueue
        Get
            Return m_Queue
        End Get
        Set(ByVal value As CommunicationQueue)
            m_Queue = value
            RaisePropertyChanged("Queue")
        End Set
    End Property
    Private m_Queue As New CommunicationQueue

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ByVal _Template As CommunicationTemplate, ByVal _EmailTo As String, ByVal _EmailFrom As String, ByVal _Queue As CommunicationQueue)
        ' The template must not be Nothing because its Subject is read below. Fields are set
        ' directly, so no change notifications fire during construction.
        m_CommTemplate = _Template
        m_Queue = _Queue
        m_EmailSubject = _Template.Subject
        m_EmailFrom = _EmailFrom
        m_EmailTo = _EmailTo

        ' Runs last because it reads the queue and template assigned above.
        Initialize()

    End Sub

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Each read wraps the handler in a new RelayCommand.
    ''' </summary>
    Public ReadOnly Property SendCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSend)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property EditTemplateCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditTemplate)
        End Get
    End Property

#End Region

#Region " Private Functions "

    Private Sub Initialize()
        Dim commType As New Model.CommunicationType
        ' Resolves the functional area in two lookups: queue entry to communication type, then
        ' type to functional area.
        commType = Model.CommunicationType.GetCommunicationTypeByID(m_Queue.CommunicationTypeID)
        Dim functionalArea As New CommunicationFunctionalArea
        functionalArea = CommunicationFunctionalArea.GetAllCommunicationFunctionalAreasByFunctionalAreaID(commType.CommunicationFunctionalAreaID)
        ' Appointment and Operations have their own merge routines, and Family, Finance, Food and
        ' Vendor share the family one. Any other name leaves the document Nothing, so SendEmail
        ' then returns False.
        Select Case functionalArea.Name
            Case "Appointment"
                m_DocumentXaml = CommunicationModule.ManageCommunicationQueueMailMerge(m_Queue, m_CommTemplate)
            Case "Family"
                m_DocumentXaml = CommunicationModule.FamilyCommunicationMailMerge(m_Queue, m_CommTemplate)
            Case "Finance"
                m_DocumentXaml = CommunicationModule.FamilyCommunicationMailMerge(m_Queue, m_CommTemplate)
            Case "Food"
                m_DocumentXaml = CommunicationModule.FamilyCommunicationMailMerge(m_Queue, m_CommTemplate)
            Case "Operations"
                m_DocumentXaml = CommunicationModule.OperationsCommunicationMailMerge(m_Queue, m_CommTemplate)
            Case "Vendor"
                m_DocumentXaml = CommunicationModule.FamilyCommunicationMailMerge(m_Queue, m_CommTemplate)
        End Select

    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        ' Close this window
        EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub OnSend(ByVal Param As Object)
        ' On failure the popup stays open and only a message is shown, so the user can retry or
        ' cancel.
        If SendEmail() Then
            ' Show a status message
            Dim args As New StatusMessageEventArgs("E-Mail communication was successfully sent!", StatusMessageTypeEnum.Informational)
            EventService.GetEvent(Of ShowStatusMessageBoxEvent)().Publish(args)

            ' Close this window
            EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
        Else
            Dim args As New StatusMessageEventArgs("There was a problem sending the communication!", StatusMessageTypeEnum.Informational)
            EventService.GetEvent(Of ShowStatusMessageBoxEvent)().Publish(args)
        End If

    End Sub

    Private Sub OnEditTemplate(ByVal Param As Object)
        ' Navigate to the Manage Communication Templates screen, passing the current template ID
        Dim naviEvent = EventService.GetEvent(Of NavigateEvent)()
        Dim payload = New NavigationPayload
        payload.Destination = "ManageCommunicationTemplates"
        ' The popup is not closed. The new view model receives only the template ID.
        payload.DataContext = New ManageCommunicationTemplates(m_CommTemplate.ID)
        naviEvent.Publish(payload)
    End Sub

    Public Function SendEmail() As Boolean

        ' Replacements are literal and depend on their order. The opening tag must be
        ' converted before the generic FlowDocument replacement below, or its name would be
        ' rewritten there instead. A Nothing document returns False.
        If m_DocumentXaml Is Nothing Then Return False
        m_DocumentXaml = m_DocumentXaml.Replace("<FlowDocument PagePadding=""5,0,5,0"" AllowDrop=""True"" xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation"">", "<html>")
        m_DocumentXaml = m_DocumentXaml.Replace("<Paragraph Margin=""0"" FontFamily=""Georgia, Serif, Courier New"" />", "<p style=""margin:25px""></p>")
        m_DocumentXaml = m_DocumentXaml.Replace("Paragraph", "p")

        m_DocumentXaml = m_DocumentXaml.Replace("Margin=""0"" FontFamily=""Georgia, Serif, Courier New""", "style=""margin:0px; padding:0px; font-family:Georgia, serif, Courier New;""")
        ' Only bold runs with exactly this attribute text are converted, while the next line
        ' converts every closing Run tag.
        m_DocumentXaml = m_DocumentXaml.Replace("<Run FontWeight=""Bold"" xml:space=""preserve"">", "<b>")
        m_DocumentXaml = m_DocumentXaml.Replace("</Run>", "</b>")

        ' Catches the closing document tag and any occurrence the opening-tag replacement did not
        ' match.
        m_DocumentXaml = m_DocumentXaml.Replace("FlowDocument", "html")
        ' Also affects attributes produced above: style="margin:25px" becomes style='margin:25px'.
        m_DocumentXaml = m_DocumentXaml.Replace("""", "'")

        Dim htmlbody = m_DocumentXaml

        Dim DocumentGenerationClientProxy As New DocumentGenerationDataService.DocumentGenerationDataServiceClient()
        Try
            ' The MailMessage constructor throws on empty or malformed addresses. The Catch turns
            ' that into a False result.
            Dim Mail As New MailMessage(m_EmailFrom, m_EmailTo)

            Mail.IsBodyHtml = True

            Mail.Body = htmlbody
            Mail.Subject = m_EmailSubject

            ' The message is wrapped in a SerializeableMailMessage before being handed to
            ' Clinic.SendMail.
            Dim result = Tormevo.Model.Clinic.SendMail(New SerializeableMailMessage(Mail))

        Catch ex As Exception
            Return False
        End Try

        ' True means only that no exception was raised while building and handing off the message.
        Return True

    End Function

#End Region

End Class
