' Decides at startup whether the client can reach the state server or an offline server in
' checked-out mode, tells the user what it found, and then either opens the login view or waits
' for input. The constructor loads the offline parameters, runs FindStatus and creates the
' versioning service. Any exception among these steps shows a message box and ends the process.
' FindStatus sets the bound visibility flags, LabelText and DisconnectedParameters.Online. It logs
' in directly when neither the server text box nor the Continue button is shown. Otherwise
' AssignOfflineServer reruns FindStatus in the background with the entered server, and
' ContinueCommand goes to login.
Imports Tormevo.Model
Imports Tormevo.ProxyService
Imports System.ServiceModel
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Reflection

Public Class StartUpVM
    Inherits ViewModelBase
    ''' <summary>
    ''' Read once per instance from the OfflineServerFileName app setting when the object is
    ''' created.
    ''' </summary>
    Private c_OfflineFileName As String = System.Configuration.ConfigurationManager.AppSettings("OfflineServerFileName")
    Public Sub New()
        Try
            'Load and setup the Offline-2-Offline parameters
            DisconnectedParameters.GetOfflineInfo(System.Windows.Interop.BrowserInteropHelper.IsBrowserHosted)

            'This will pick up the ISE Mode Parameter Stuff
            FindStatus()

            'This will intentionally do a call to the versioning service before the ISE does it every night
            'This results in the possibility of getting a version mismatch before the ISE can complete
            'This was a side effect of calling an IIS Hosted Service by an IP address rather than a hostname due to
            'The inablility of SSL certs to be assigned to an IP address for some reason.
            DataServicesFactory.GetVersioningDataservice()
        Catch ex As Exception
            ' A message containing "text/html" with an inner exception makes the inner message the
            ' one shown instead; without an inner exception the outer message is kept.
            If ex.Message.Contains("text/html") AndAlso ex.InnerException IsNot Nothing Then
                ex = ex.InnerException
            End If
            System.Windows.MessageBox.Show(ex.Message, "An error occured in the startup view model")
            ' Exit code 1 ends the whole process, so no view is ever shown after a startup
            ' failure.
            Environment.Exit(1) ' as asumption, this will cause a crash and mslogs file to generate
        End Try
    End Sub

#Region "Properties"
    Private m_ShowTextBox As Boolean
    ''' <summary>
    ''' Each setter raises PropertyChanged so the bound view updates; FindStatus resets ShowLabel,
    ''' ShowTextBox and ShowContinueButton to False on every run before deciding which to turn back
    ''' on.
    ''' </summary>
    Public Property ShowTextBox() As Boolean
        Get
            Return m_ShowTextBox
        End Get
        Set(ByVal value As Boolean)
            m_ShowTextBox = value
            Me.RaisePropertyChanged("ShowTextBox")
        End Set
    End Property

    Private m_ShowLabel As Boolean
    Public Property ShowLabel As Boolean
        Get
            Return m_ShowLabel
        End Get
        Set(ByVal value As Boolean)
            m_ShowLabel = value
            Me.RaisePropertyChanged("ShowLabel")
        End Set
    End Property
    Private m_ShowButton As Boolean
    Public Property ShowButton As Boolean
        Get
            Return m_ShowButton
        End Get
        Set(ByVal value As Boolean)
            m_ShowButton = value
            Me.RaisePropertyChanged("ShowButton")
        End Set
    End Property
    Private m_ShowContinueButton As Boolean

    Public Property ShowContinueButton As Boolean
        Get
            Return m_ShowContinueButton
        End Get
        Set(ByVal value As Boolean)
            m_ShowContinueButton = value
            Me.RaisePropertyChanged("ShowContinueButton")
        End Set
    End Property

    Private m_TextBoxText As String
    Public Property TextBoxText() As String
        Get
            Return m_TextBoxText
        End Get
        Set(ByVal value As String)
            m_TextBoxText = value
            Me.RaisePropertyChanged("TextBoxText")
        End Set
    End Property
    Private m_LabelText As String
    Public Property LabelText() As String
        Get
            Return m_LabelText
        End Get
        Set(ByVal value As String)
            m_LabelText = value
            Me.RaisePropertyChanged("LabelText")
        End Set
    End Property
    ''' <summary>
    ''' Used only in the cannot-connect message; this class never assigns it, so the message shows
    ''' whatever value was set from outside.
    ''' </summary>
    Public Property EndPointAddress As String

#End Region
#Region "Commands"

    ''' <summary>
    ''' Each read returns a new RelayCommand; this one runs ContinueProcess, which retries the
    ''' status check.
    ''' </summary>
    Public ReadOnly Property AssignOfflineServer() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Me.ContinueProcess)
        End Get
    End Property

    Public ReadOnly Property ContinueCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Me.LogIn)
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Builds a four-line summary, and each line calls the services again rather than reusing
    ''' earlier results.
    ''' </summary>
    Private Sub DisplayStatus()
        Dim status As String = String.Empty
        status = "Can Connect to State Server=" & CanConnectToStateServer.ToString() & vbCrLf
        status &= "Has Valid Offline Server=" & HasValidOfflineServer().ToString() & vbCrLf
        status &= "Is Configured to use Offline Server=" & DisconnectedParameters.IsConfiguredToUseOfflineServer.ToString() & vbCrLf
        status &= "Offline Server In Checked Out Mode=" & OfflineServerInCheckedOutMode().ToString()
        System.Windows.MessageBox.Show(status, "Server Status")
    End Sub
    Public Sub FindStatus()

        ' The returned service is discarded; only the factory call itself happens here.
        Call DataServicesFactory.GetDataSyncDataservice()
        Me.IsPageLoading = False

        Me.ShowLabel = False
        Me.ShowTextBox = False
        Me.ShowContinueButton = False

        ' Online is the inverse of the checked-out test, so if that test fails and returns False
        ' the client is treated as online.
        DisconnectedParameters.Online = Not OfflineServerInCheckedOutMode()
        ' Outcomes: state server reachable with a valid offline server shows a label, the Continue
        ' button and an alert; reachable without one shows nothing and logs in at once;
        ' unreachable and not checked out shows a label, the server text box and an alert;
        ' unreachable but checked out shows nothing and logs in.
        If CanConnectToStateServer() = True Then
            'Check For Active Offline Server
            If HasValidOfflineServer() = True Then

                ' When this machine's name was force-checked-in, the clean-up message replaces the
                ' checked-out message.
                Dim WasForcedCheckedOutMachineReset As Boolean = ForcedCheckIn.CheckIfMachineWasForceCheckedIn(Environment.MachineName)
                If WasForcedCheckedOutMachineReset Then
                    Me.ShowLabel = True
                    Me.ShowContinueButton = True

                    Me.LabelText = "The clinics checked out on this server were checked in forcefully, hence data base clean up must happen."

                Else
                    Me.ShowLabel = True
                    Me.ShowContinueButton = True

                    Me.LabelText = "Application was able to connect to the State Server, however, the Offline Server this machine is configured to use (" & DisconnectedParameters.OfflineServerName & ") has records checked out." & vbCr & vbCr &
                    "As a result this application will continue in a ""Offline"" mode until records are checked in from the Offline Server (" & DisconnectedParameters.OfflineServerName & ")."

                End If
                System.Windows.MessageBox.Show(LabelText, "Alert")
            Else
            End If
        Else
            If OfflineServerInCheckedOutMode() = False Then
                Me.TextBoxText = DisconnectedParameters.OfflineServerName
                Me.ShowLabel = True
                Me.ShowTextBox = True
                Me.LabelText = "Cannot find an active server (" & EndPointAddress & ") ." & vbCr & vbCr & "Application attempted to contact to the State Server but was not able to establish a connection." & vbCr & vbCr
                ' The second paragraph depends only on whether an offline server name is
                ' configured; either way the message ends with the prompt to enter an alternate
                ' server.
                If DisconnectedParameters.OfflineServerName IsNot Nothing Then
                    Me.LabelText &= "Application attempted to contact an Offline Server (" & DisconnectedParameters.OfflineServerName & ") but was unable to establish a connection or there server was not in a Checked Out state." & vbCr & vbCr
                Else
                    Me.LabelText = Me.LabelText & "Application is not configured to use an Offline Server." & vbCr & vbCr
                End If

                Me.LabelText = LabelText & "If you would like to attempt connecting to an alternate Offline Server please enter the IP Address or Hostname below, otherwise re-establish your internet connection and try again."
                System.Windows.MessageBox.Show(LabelText, "Alert")
            End If


        End If

        ' Every branch ends here. The alerts are modal, so the login screen is requested only
        ' after they close, and only when no alternate-server entry or Continue button is shown.
        If Not Me.ShowTextBox AndAlso Not Me.ShowContinueButton Then
            ' LogIn ignores its argument, so Nothing is passed.
            Me.LogIn(Nothing)
        End If

    End Sub
    ''' <summary>
    ''' Both conditions are required: being configured for an offline server and having
    ''' IsDisconnectedHub return True.
    ''' </summary>
    Public Function HasValidOfflineServer() As Boolean
        If DisconnectedParameters.IsConfiguredToUseOfflineServer Then
            If OfflineServerInCheckedOutMode() Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' An EndpointNotFoundException from CanConnect returns False. Any other exception from
    ''' CanConnect is published as an unhandled error but still returns True. A failure to create
    ''' the service returns False.
    ''' </summary>
    Private Function CanConnectToStateServer() As Boolean
        Try
            Dim dataSyncDataservice As Tormevo.Model.IDataSyncDataService = DataServicesFactory.GetDataSyncDataservice()
            Try
                dataSyncDataservice.CanConnect()
            Catch ex As EndpointNotFoundException
                Return False
            Catch ex As Exception
                EventAggregatorservice.EventService.GetEvent(Of UnhandledExceptionEvent).Publish(New ErrorVM(ex))
            End Try

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Any exception returns False, so an unreachable login service reads as not checked out.
    ''' </summary>
    Public Shared Function OfflineServerInCheckedOutMode() As Boolean
        Try
            Dim loginDataService = Tormevo.Model.DataServicesFactory.GetLoginDataservice()

            Return loginDataService.IsDisconnectedHub()
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Sub ContinueProcess(NavigateTo As Object)

        If TextBoxText <> "" Then
            'Change CenterPoint if TextBox has a value entered by user
            DisconnectedParameters.OfflineServerName = TextBoxText
        End If
        ' FindStatus clears IsPageLoading as its first visible change, ending the loading state
        ' set here.
        Me.IsPageLoading = True
        StartAsynchronousTasks(New System.Action() {AddressOf FindStatus})

    End Sub

    Private Sub LogIn(ByVal NavigateTo As Object)

        ' Published with no payload, before the login thread is started.
        EventAggregatorservice.EventService.GetEvent(Of ConnectivityChangeEvent).Publish(Nothing)

        Me.IsPageLoading = True
        ' OnLoginThread is queued as an action paired with a Nothing argument.
        StartAsynchronousTasks(New Tuple(Of System.Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(AddressOf OnLoginThread, Nothing)})
    End Sub
    ''' <summary>
    ''' Navigates by publishing NavigateEvent with the destination "LoginView" and a new LoginVM as
    ''' its data context.
    ''' </summary>
    Private Sub OnLoginThread(ByVal NavigateTo As Object)
        'Return to start of system - LoginView

        EventAggregatorservice.EventService.GetEvent(Of NavigateEvent).Publish(New NavigationPayload With {.Destination = "LoginView", .DataContext = New LoginVM()})

    End Sub
End Class
