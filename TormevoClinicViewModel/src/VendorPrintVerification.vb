' Backs a popup that lists a vendor communication's payloads and lets the user reprint selected
' ones. The constructor stores the payloads, template and subject. PrintAll sets or clears every
' payload's Print flag at once. Reprint sends each flagged payload's data and the template
' location to the document generation service, saves the returned PDF to isolated storage and
' prints it. OK and cancel both hide the popup and raise OKButtonPressed.
Imports Tormevo.Model
Imports Tormevo.Model.Enumerations.PrintVerification
Imports System.Printing
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Tormevo.Framework.FileStorage
Imports System.ServiceModel

Public Class VendorPrintVerification
    Inherits ViewModelBase

#Region " Class Level Variables "

    Private m_ShowPopup As Boolean
    Private m_SelectedTemplate As VendorCommunicationTemplate
    Private m_MessageSubject As String
    Private m_Payloads As List(Of VendorCommunicationPayload)
    Private m_PrintAll As Boolean

#End Region

#Region " Public Properties "

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property SelectedTemplate As VendorCommunicationTemplate
        Get
            Return m_SelectedTemplate
        End Get
        Set(value As VendorCommunicationTemplate)
            m_SelectedTemplate = value
            RaisePropertyChanged("SelectedTemplate")
        End Set
    End Property

    Public Property MessageSubject As String
        Get
            Return m_MessageSubject
        End Get
        Set(value As String)
            m_MessageSubject = value
            RaisePropertyChanged("MessageSubject")
        End Set
    End Property


    Public Property Payloads As List(Of VendorCommunicationPayload)
        Get
            Return m_Payloads
        End Get
        Set(value As List(Of VendorCommunicationPayload))
            m_Payloads = value
            RaisePropertyChanged("Payloads")
        End Set
    End Property


    ''' <summary>
    ''' Overwrites every payload's Print flag, so Payloads must be assigned before this is set;
    ''' Payloads is also notified so bound rows refresh.
    ''' </summary>
    Public Property PrintAll As Boolean
        Get
            Return m_PrintAll
        End Get
        Set(value As Boolean)
            m_PrintAll = value
            If m_PrintAll Then
                For Each Payload As VendorCommunicationPayload In Me.Payloads
                    Payload.Print = True
                Next
            Else
                For Each Payload As VendorCommunicationPayload In Me.Payloads
                    Payload.Print = False
                Next
            End If
            RaisePropertyChanged("PrintAll", "Payloads")
        End Set
    End Property

#End Region

#Region " Events "

    ''' <summary>
    ''' Raised with no arguments by both the OK and cancel commands, so a listener cannot tell them
    ''' apart.
    ''' </summary>
    Public Event OKButtonPressed()

#End Region

#Region " Constructor "

    Public Sub New(_Payloads As List(Of VendorCommunicationPayload), _SelectedTemplate As VendorCommunicationTemplate, _MessageSubject As String)
        Me.Payloads = _Payloads
        Me.SelectedTemplate = _SelectedTemplate
        Me.MessageSubject = _MessageSubject
    End Sub

#End Region

#Region " Commands "

    Public ReadOnly Property OK As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnOK))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' Cancel reuses OnOK, so it also hides the popup and raises OKButtonPressed.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnOK))
        End Get
    End Property

    Public ReadOnly Property Reprint As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnReprint))
        End Get
    End Property

#End Region

#Region " Private Helper Methods "

    Private Sub OnOK(param As Object)
        ShowPopup = False
        RaiseEvent OKButtonPressed()
    End Sub

    Private Sub OnReprint(param As Object)
        ' Nothing is printed when the list is empty; GetPrintDialog always returns an instance, so
        ' the dialog check never stops the loop.
        If Me.Payloads.Count > 0 Then
            Dim dia As PrintDialog = GetPrintDialog()
            If Not IsNothing(dia) Then
                Dim printQ As PrintQueue = dia.PrintQueue

                For Each Payload As VendorCommunicationPayload In Me.Payloads
                    If Payload.Print Then
                        ' A separate service client is built for each flagged payload.
                        Dim client As New DocumentGenerationDataService.DocumentGenerationDataServiceClient("WSHttpBinding_IDocumentGenerationDataService")

                        ' The default ClientCredentials behavior is removed before adding the one
                        ' from DataServiceBase, because WCF's behavior collection is keyed by type
                        ' and rejects a second entry of the same type.
                        Dim cred As ServiceModel.Description.ClientCredentials = client.ChannelFactory.Endpoint.Behaviors.Find(Of ServiceModel.Description.ClientCredentials)()
                        client.ChannelFactory.Endpoint.Behaviors.Remove(cred)

                        Dim db As New Tormevo.Model.DataServiceBase
                        client.ChannelFactory.Endpoint.Behaviors.Add(db.GetClientCredentials(True))

                        Dim File As Byte()
                        Try
                            ' Close on success and Abort on failure, so a faulted channel is not
                            ' closed normally; the rethrow ends the loop, leaving later payloads
                            ' unprinted and PrintAll not reset.
                            File = client.GeneratePDFFromWord(Me.SelectedTemplate.Location, Payload.DataDictionary)
                            client.Close()
                        Catch
                            client.Abort()
                            Throw
                        End Try
                        Dim fs As New Tormevo.Framework.FileStorage()
                        ' The PDF bytes are written to an isolated storage file with a .pdf
                        ' extension, and the printer helper is given that file path.
                        Dim path As String = fs.ImportBytesToIsolatedStorageFile(File, ".pdf")
                        RawPrinterHelper.PrintFile(path, Nothing)
                        client = Nothing
                    End If
                Next

            End If
        End If
        ' Every Print flag is cleared after a reprint attempt that finishes, even when nothing was
        ' printed.
        Me.PrintAll = False

    End Sub

    ''' <summary>
    ''' Returns a new PrintDialog that has not been shown; its PrintQueue is whatever the dialog
    ''' reports without user input.
    ''' </summary>
    Public Shared Function GetPrintDialog() As PrintDialog
        Dim retVal As PrintDialog
        Dim pd As New PrintDialog
        retVal = pd
        Return retVal
    End Function


#End Region

End Class
