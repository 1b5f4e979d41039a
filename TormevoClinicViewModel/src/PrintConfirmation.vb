' Drives a confirmation popup for a range of food instrument serial numbers, offering to print a
' register report, reprint the range, or start a new batch. The constructor stores the range in
' StartingSerialNumber and EndingSerialNumber, and every action reads it from there. Printing and
' starting a new batch both mark the range's creation status as pending first, unless
' IsFICreationStatusUpdated is already True. Navigation goes through the event aggregator, while
' report parameters go to Print_RegisterClick listeners. Option Compare Text also makes the
' report-name lookup in PrintRegister case-insensitive.
Option Compare Text

Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel.Events
Imports Microsoft.Practices.Composite.Events
Imports System


Public Class PrintConfirmation
    Inherits ViewModelBase

    Public Event Print_RegisterClicked(ByVal e As ReportParameters)
    Private m_ShowPopup As Boolean
    Private m_IsCustomContentOpen As Boolean
    Private m_IsPopupClose As Boolean
    Private m_IsPopupResultValid As Boolean
    Private m_StartingSerialNumber As Int64
    Private m_EndingSerialNumber As Int64
    Private m_IsFICreationStatusUpdated As Boolean
    ''' <summary>
    ''' Starts True, so the cancel button stays visible unless a caller clears it.
    ''' </summary>
    Private m_IsCancelVisible As Boolean = True

    Property IsCancelVisible As Boolean
        Get
            Return m_IsCancelVisible
        End Get
        Set(value As Boolean)
            m_IsCancelVisible = value
            RaisePropertyChanged("IsCancelVisible")
        End Set
    End Property
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public Event Print_RegisterClick(ByVal e As ReportParameters)


    ''' <summary>
    ''' Unlike ShowPopup, this setter and IsPopupResultValid's also set PageIsDirty.
    ''' </summary>
    Public Property IsPopupClose() As Boolean
        Get
            Return m_IsPopupClose
        End Get
        Set(ByVal value As Boolean)
            m_IsPopupClose = value
            RaisePropertyChanged("IsPopupClose")
            PageIsDirty = True
        End Set
    End Property
    Public Property IsPopupResultValid() As Boolean
        Get
            Return m_IsPopupResultValid
        End Get
        Set(ByVal value As Boolean)
            m_IsPopupResultValid = value
            RaisePropertyChanged("IsPopupResultValid")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' The range properties raise no change notification; the commands read their values only when
    ''' they run.
    ''' </summary>
    Public Property StartingSerialNumber() As Int64
        Get
            Return m_StartingSerialNumber
        End Get
        Set(value As Int64)
            m_StartingSerialNumber = value
        End Set
    End Property

    Public Property EndingSerialNumber() As Int64
        Get
            Return m_EndingSerialNumber
        End Get
        Set(value As Int64)
            m_EndingSerialNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing in this class sets this flag, so it stays False unless a caller sets it.
    ''' </summary>
    Public Property IsFICreationStatusUpdated() As Boolean
        Get
            Return m_IsFICreationStatusUpdated
        End Get
        Set(value As Boolean)
            m_IsFICreationStatusUpdated = value
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new RelayCommand around the handler, so a binding gets a fresh instance
    ''' on every read.
    ''' </summary>
    Public ReadOnly Property StartNewBatchCommand() As ICommand
        Get
            Return New RelayCommand(New System.Action(Of Object)(AddressOf StartNewBatch))
        End Get
    End Property

    Public ReadOnly Property ReprintCommand() As ICommand
        Get
            Return New RelayCommand(New System.Action(Of Object)(AddressOf Reprint))
        End Get
    End Property

    Public ReadOnly Property PrintRegisterCommand() As ICommand
        Get
            Return New RelayCommand(New System.Action(Of Object)(AddressOf PrintRegister))
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(New System.Action(Of Object)(AddressOf OnXCloseButton))
        End Get
    End Property

    ''' <summary>
    ''' Closing the popup navigates to the reprint view for the same range, then hides the popup.
    ''' </summary>
    Private Sub OnXCloseButton(param As Object)
        Call Reprint(Nothing)

        ShowPopup = False
    End Sub
    ''' <summary>
    ''' Looks up the report definition, fills the named parameters, and raises Print_RegisterClick
    ''' for a listener to run the report; failures become status messages.
    ''' </summary>
    Private Sub PrintRegister(ByVal Value As Object)
        If Not Me.IsFICreationStatusUpdated Then
            UpdateFoodInstrumentFICreationStatus()
        End If
        Try
            Dim _ReportParams As New ReportParameters
            ' SingleOrDefault gives Nothing when no report has that name, which the Else branch
            ' handles; two matches throw and land in the Catch.
            Dim _report As Reports = (From _RL In ReportsMaintenance.Reports Where (_RL.Name = Reports.ReportName.ManualFoodInstrumentFIs.StringValue)).SingleOrDefault
            If _report IsNot Nothing Then
                _ReportParams.Add("pReportID", _report.ID.ToString)
                _ReportParams.Add("pStateID", AppUser.SelectedStateAgency.ID.ToString)
                _ReportParams.Add("State", AppUser.GetStateAgencyID.ToString)
                ' Each serial number goes through CInt before becoming a string.
                _ReportParams.Add("StartingSerialNumber", CInt(Me.StartingSerialNumber).ToString())
                _ReportParams.Add("EndingSerialNumber", CInt(Me.EndingSerialNumber).ToString())
                _ReportParams.Add("StateAgencyName", AppUser.SelectedStateAgency.StateAgencyName)

                RaiseEvent Print_RegisterClick(_ReportParams)
            Else
                PostStatusMessage("Report not found")
            End If
        Catch ex As Exception
            PostStatusMessage("Report Server Error: " & ex.Message)
        End Try
        ' Runs after success, a missing report or an exception, so the popup closes in every case.
        ShowPopup = False
    End Sub

    Private Sub Reprint(ByVal Value As Object)
        ' Hands the current range to the reprint view model, which the payload then carries to the
        ' navigation handler.
        Dim StartEndDates As New RePrintManualFoodInstruments(Me.StartingSerialNumber, Me.EndingSerialNumber)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "RePrintManualFoodInstruments", .ViewModel = StartEndDates})
    End Sub

    Private Sub StartNewBatch(ByVal Value As Object)
        If Not Me.IsFICreationStatusUpdated Then
            UpdateFoodInstrumentFICreationStatus()
        End If
        ' Publishes only a view name string, whereas Reprint publishes a payload carrying a view
        ' model instance.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("GenerateManualFoodInstruments")
    End Sub

    Public Sub New(ByVal startingSerialNumber As Int64, ByVal endingSerialNumber As Int64)

        Me.StartingSerialNumber = startingSerialNumber
        Me.EndingSerialNumber = endingSerialNumber
        ' Cleared last so that building the popup does not mark the page dirty.
        PageIsDirty = False
    End Sub

    Public Sub New()
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Both callers ignore the returned Boolean.
    ''' </summary>
    Private Function UpdateFoodInstrumentFICreationStatus() As Boolean
        Return FoodIssuance.UpdateFoodInstrumentFICreationStatustoPending(Me.StartingSerialNumber, Me.EndingSerialNumber)
    End Function

End Class
