' Wraps one vendor event model record for display in a list: text properties read straight from
' the model, a date formatted for display, and flags saying whether status update or navigation is
' offered for the event's type. Two commands route into OnStatusUpdate and OnNavigate, which
' switch on the event type and use the event's ID as the key of the detail record for that type.
' Navigation either loads the detail and publishes a view name plus view model through the event
' aggregator, raises one of this class's events for a listener, or opens an archived communication
' document. CanNavigate and OnNavigate list the same event types, so a type added to one needs a
' matching case in the other.
Imports Tormevo.Model
Imports Tormevo.Framework
Public Class VendorEvent
    Inherits ViewModelBase
    ''' <summary>
    ''' Every property reads through this model, and the EventDate setter writes into it.
    ''' </summary>
    Private m_VendorEvent As Tormevo.Model.VendorEvent
    ''' <summary>
    ''' The model must not be Nothing, since every property dereferences it without a check.
    ''' </summary>
    Sub New(ByVal VendorEventModel As Tormevo.Model.VendorEvent)
        m_VendorEvent = VendorEventModel
    End Sub

    Public ReadOnly Property EventTypeString() As String
        Get
            Return m_VendorEvent.EventTypeString
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return m_VendorEvent.LongDescription
        End Get
    End Property
    Public ReadOnly Property ShortDescription() As String
        Get
            Return m_VendorEvent.ShortDescription
        End Get
    End Property

    ''' <summary>
    ''' The short form always uses the fixed M/d/yyyy pattern, whatever the culture, while the long
    ''' form uses Date.ToString with the current culture, so the two forms can look different in
    ''' non-US settings.
    ''' </summary>
    Public ReadOnly Property EventDisplayDate() As String
        Get
            ' Only the date shows at exact midnight or exactly 1:00 AM; 1:45 AM and 2:00 AM show
            ' date and time.
            Return If((m_VendorEvent.EventDate.Hour = 0 OrElse m_VendorEvent.EventDate.Hour = 1) AndAlso m_VendorEvent.EventDate.Minute = 0 AndAlso m_VendorEvent.EventDate.Second = 0, m_VendorEvent.EventDate.Date.ToString("M/d/yyyy"), m_VendorEvent.EventDate.ToString)
        End Get
    End Property

    ''' <summary>
    ''' EventDisplayDate is recomputed from this same value on each read, so a new date changes the
    ''' displayed text the next time it is read.
    ''' </summary>
    Public Property EventDate() As Date
        Get
            Return m_VendorEvent.EventDate
        End Get
        Set(value As Date)
            m_VendorEvent.EventDate = value
        End Set
    End Property

    Public ReadOnly Property Status() As String
        Get
            Return m_VendorEvent.Status
        End Get
    End Property

    ''' <summary>
    ''' Only communication tracking events offer a status update, which matches the single case
    ''' OnStatusUpdate acts on.
    ''' </summary>
    Public ReadOnly Property CanUpdateStatus() As Boolean
        Get
            Select Case m_VendorEvent.EventType
                Case VendorEventType.CommunicationTracking
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Decides per event type whether navigation is offered; most types always allow it, while
    ''' communication, violation, authorization and risk analysis events depend on the description,
    ''' the user's access or the ID. OnNavigate does not re-check this itself.
    ''' </summary>
    Public ReadOnly Property CanNavigate() As Boolean
        Get
            Select Case m_VendorEvent.EventType
                Case VendorEventType.ComplianceBuy
                    Return True
                Case VendorEventType.DisqualifiedStatusChange
                    Return True
                Case VendorEventType.Investigation
                    Return True
                Case VendorEventType.InventorySurvey
                    Return True
                Case VendorEventType.InventoryAudit
                    Return True
                Case VendorEventType.MonitoringVisit
                    Return True
                Case VendorEventType.PriceSurvey
                    Return True
                Case VendorEventType.CommunicationTracking
                    ' Concatenating with "" turns a Nothing description into an empty string so
                    ' ToLower cannot fail, and lower-casing makes the match case-insensitive, so a
                    ' description such as "Exported list" returns False.
                    Return Not ("" & m_VendorEvent.LongDescription).ToLower().Contains("export")
                Case VendorEventType.Violation
                    Return SecurityManager.HasAccess(UserSecurityAccessEnum.AuExecVendorAppeal, True)
                Case VendorEventType.Authorization
                    ' An authorization event is navigable only when its ID is nonzero, since
                    ' OnNavigate passes that ID on to the listener.
                    Return m_VendorEvent.ID <> 0
                Case VendorEventType.Termination
                    Return True
                Case VendorEventType.VendorRiskAnalysis
                    Return SecurityManager.HasAccess(UserSecurityAccessEnum.AuVendorVendorRiskAnalysis, True)
                Case VendorEventType.VendorAppeal
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property StatusUpdateCommand() As System.Windows.Input.ICommand
        Get
            ' Each read builds a new RelayCommand bound to OnStatusUpdate, so no command state is
            ' kept between reads.
            Return New Tormevo.Framework.RelayCommand(AddressOf OnStatusUpdate)
        End Get
    End Property

    ''' <summary>
    ''' Any event type other than communication tracking falls through the Select and does nothing;
    ''' the command parameter is ignored.
    ''' </summary>
    Public Sub OnStatusUpdate(ByVal Param As Object)
        Select Case m_VendorEvent.EventType
            Case VendorEventType.CommunicationTracking
                ' Only the ID is raised; the listener decides how to show or change the
                ' communication status.
                RaiseEvent VendorCommunicationStatusClicked(m_VendorEvent.ID)
        End Select
    End Sub


    Public ReadOnly Property NavigateCommand() As System.Windows.Input.ICommand
        Get
            ' Each read builds a new RelayCommand bound to OnNavigate; the command parameter is
            ' not used.
            Return New Tormevo.Framework.RelayCommand(AddressOf OnNavigate)
        End Get
    End Property

    ''' <summary>
    ''' For each type the event's ID is passed to that type's own loader or view model constructor,
    ''' such as GetMonitoringVisitByID or GetInvestigation, so the ID must be the key of that detail
    ''' record.
    ''' </summary>
    Public Sub OnNavigate(ByVal Param As Object)
        Select Case m_VendorEvent.EventType
            Case VendorEventType.MonitoringVisit
                Dim monitoringVisitModel As Model.MonitoringVisit
                Dim monitoringVisitVM As VendorMonitoringVisit
                Dim navObject As Events.NavMgrNavigationPayload

                'open monitoring visit here
                monitoringVisitModel = Model.MonitoringVisit.GetMonitoringVisitByID(m_VendorEvent.ID)
                monitoringVisitVM = New VendorMonitoringVisit(monitoringVisitModel)
                ' The View string names the screen that the navigation manager pairs with the
                ' supplied view model.
                navObject = New Events.NavMgrNavigationPayload With {.View = "VendorMonitoringVisit", .ViewModel = monitoringVisitVM}
                EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(navObject)
            Case VendorEventType.ComplianceBuy
                Dim complianceBuyVM As New ComplianceBuy(m_VendorEvent.ID, False)
                Dim navObject As New Events.NavMgrNavigationPayload With {.View = "ComplianceBuy", .ViewModel = complianceBuyVM}
                EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(navObject)
            Case VendorEventType.InventoryAudit
                Dim inventoryAuditVM As New InventoryAudit(m_VendorEvent.ID)
                Dim navObject As New Events.NavMgrNavigationPayload With {.View = "InventoryAudit", .ViewModel = inventoryAuditVM}
                EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(navObject)
            Case VendorEventType.InventorySurvey
                ' Inventory surveys are published on VendorServicesNavigateEvent rather than
                ' NavigationManagerNavigateEvent, so a different subscriber handles this
                ' navigation.
                Dim navigateEvent As Events.VendorServicesNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)()
                Dim inventorySurveyVM As VendorInventorySurvey = New VendorInventorySurvey(m_VendorEvent.ID)
                navigateEvent.Publish(New Events.NavMgrNavigationPayload With {.View = "VendorInventorySurvey", .ViewModel = inventorySurveyVM})


            Case VendorEventType.Investigation
                Dim investigationModel As Model.Investigation
                Dim investigationVM As VendorInvestigation
                Dim navObject As Events.NavMgrNavigationPayload

                investigationModel = Model.Investigation.GetInvestigation(m_VendorEvent.ID)
                investigationVM = New VendorInvestigation(investigationModel)
                navObject = New Events.NavMgrNavigationPayload With {.View = "VendorInvestigation", .ViewModel = investigationVM}
                EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(navObject)
            Case VendorEventType.CommunicationTracking
                Dim communicationLog As Model.VendorCommunication
                Dim deliveryTypeId As Integer?
                communicationLog = Model.VendorCommunication.GetVendorCommunication(m_VendorEvent.ID)
                ' DeliveryTypeID is nullable; comparing Nothing with either constant yields
                ' Nothing, which If treats as False, so an unset delivery type, or one that is
                ' neither email nor print, opens nothing.
                deliveryTypeId = communicationLog.DeliveryTypeID

                If deliveryTypeId = Model.VendorCommunication.EmailDeliveryTypeID Then 'preview an email
                    Try
                        Dim text As String

                        text = Model.VendorCommunication.GetArchiveTextFile(m_VendorEvent.ID)
                        Dim path = AppDomain.CurrentDomain.BaseDirectory

                        ' The text goes to preview.txt in the application's base directory, and
                        ' passing False overwrites rather than appends, so every email preview
                        ' reuses and replaces the same file.
                        Dim writer As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(path & "preview.txt", False)
                        writer.Write(text)
                        ' Closing flushes the text to disk before the file is opened for printing.
                        writer.Close()

                        RawPrinterHelper.OpenToPrintDocument(path & "preview.txt")
                    Catch ex As Exception
                        ' Failures are logged and shown as a warning status message instead of
                        ' being rethrown, so a bad archive does not end the navigation call with
                        ' an exception.
                        Logging.ExceptionLog.AddEntry("Text Preview Error", ex)
                        PostStatusMessage("There was an error displaying the text document.", Events.StatusMessageTypeEnum.Warning)
                    End Try
                ElseIf deliveryTypeId = Model.VendorCommunication.PrintDeliveryTypeID Then
                    Try
                        Dim pdf As Byte()
                        Dim storage As Framework.FileStorage
                        Dim path As String
                        pdf = Model.VendorCommunication.GetArchivePDFFile(m_VendorEvent.ID)
                        storage = New Framework.FileStorage()
                        ' The PDF bytes are saved to an isolated storage file with a .pdf
                        ' extension, and the returned path is what gets opened.
                        path = storage.ImportBytesToIsolatedStorageFile(pdf, ".pdf")

                        RawPrinterHelper.OpenToPrintDocument(path)
                    Catch ex As Exception
                        Logging.ExceptionLog.AddEntry("PDF Preview Error", ex)
                        PostStatusMessage(StringTable.ConfigurationSettings.ErrorMessages.ErrorDisplayingPDF, Events.StatusMessageTypeEnum.Warning)
                    End Try
                End If
            Case VendorEventType.VendorAppeal
                Dim appeal As New VendorAppeal(m_VendorEvent.ID, False)
                Dim navObject As New Events.NavMgrNavigationPayload With {.View = "VendorAppeal", .ViewModel = appeal}
                EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(navObject)
            Case VendorEventType.DisqualifiedStatusChange
                Dim vendorDM As New VendorDisqualificationManagement(m_VendorEvent.ID)
                Dim navObject As New Events.NavMgrNavigationPayload With {.View = "VendorDisqualificationManagement", .ViewModel = vendorDM}
                EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(navObject)
            Case VendorEventType.PriceSurvey
                Dim priceSurveyId As Int32
                priceSurveyId = m_VendorEvent.ID
                ' Price surveys open through VendorPriceSurvey.Open with Nothing as the second
                ' argument instead of a published navigation payload.
                VendorPriceSurvey.Open(priceSurveyId, Nothing)
            Case VendorEventType.Violation
                ' Violation, authorization and risk analysis details are left to whoever handles
                ' this class's events, each receiving the event's ID.
                RaiseEvent VendorViolationDetailClicked(m_VendorEvent.ID)
            Case VendorEventType.Authorization
                RaiseEvent VendorAuthorizationDetailClicked(m_VendorEvent.ID)
            Case VendorEventType.Termination
                Dim termination As Model.VendorTermination
                termination = Model.VendorTermination.GetVendorTermination(m_VendorEvent.ID)
                Dim nTerm As New VendorTerminate(termination)
                ' ViewOnly is set on the termination view model before it goes into the navigation
                ' payload.
                nTerm.ViewOnly = True
                Dim navObject As New Events.NavMgrNavigationPayload With {.View = "VendorTerminate", .ViewModel = nTerm}
                EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(navObject)
            Case VendorEventType.VendorRiskAnalysis
                RaiseEvent VendorToVendorRiskAnalysisClicked(m_VendorEvent.ID)
        End Select
    End Sub

    ''' <summary>
    ''' Each event carries the vendor event's ID, which the listener treats as the key of the
    ''' matching detail record.
    ''' </summary>
    Public Event VendorViolationDetailClicked(ByVal VendorViolationId As Int32)
    Public Event VendorAuthorizationDetailClicked(ByVal VendorAuthorizationID As Int32)
    Public Event VendorTerminationDetailClicked(ByVal VendorTerminationID As Int32)
    Public Event VendorCommunicationStatusClicked(ByVal VendorCommunicationID As Int32)
    Public Event VendorToVendorRiskAnalysisClicked(ByVal VendorRiskAnalysisID As Int32)

End Class
