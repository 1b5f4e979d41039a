' Lists a vendor's upcoming training events and opens the event details page, either for the
' selected event or for a new one. The events are loaded synchronously in the constructor. Opening
' an event builds a Meeting from that event's date and times, while adding passes a Meeting whose
' ID is -1.
Imports Tormevo.Model
Imports System.Windows.Input

Public Class VendorTrainingSchedule

    Inherits ViewModelBase

    Private m_SelectedTrainingEvent As Model.VendorTrainingEventDisplay

    Public Property AuthorizationStep As VendorAuthorizationStep

    Private m_SearchResults As List(Of Model.VendorTrainingEventDisplay)

    Public Property SearchResults() As List(Of Model.VendorTrainingEventDisplay)
        Get
            Return m_SearchResults
        End Get
        Set(ByVal Value As List(Of Model.VendorTrainingEventDisplay))
            m_SearchResults = Value
            RaisePropertyChanged("SearchResults")
        End Set
    End Property


    Public Property SelectedTrainingEvent As Model.VendorTrainingEventDisplay
        Get
            Return m_SelectedTrainingEvent
        End Get
        Set(value As Model.VendorTrainingEventDisplay)
            m_SelectedTrainingEvent = value
        End Set
    End Property

    Public Sub New()
        Initialize()
    End Sub

    Public ReadOnly Property OpenTrainingCommand As ICommand
        Get
            ' Opening and adding share access code 23009 as their can-execute check.
            Return New RelayCommand(AddressOf OnOpenTraining, Function(e) SecurityManager.HasAccess(23009, True))
        End Get
    End Property

    Public ReadOnly Property AddVendorTrainingCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddVendorTraining, Function(e) SecurityManager.HasAccess(23009, True))
        End Get
    End Property

#Region " Back Page Cancel Command (Context Independent) "

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

    Private Sub Initialize()
        ' Dereferences the current vendor's ID, so a current vendor must be set before this view
        ' model is constructed.
        SearchResults = StaffEvent.GetFutureVendorTrainingEventsByVendorID(VendorShell.CurrentVendor.ID)
        Me.HelpLink = Help.Vendor_Training_Events
    End Sub

    Public Sub OnOpenTraining(obj As Object)
        ' With no event selected, the command does nothing.
        If IsNothing(Me.SelectedTrainingEvent) Then Return
        Dim startDateTime As DateTime = New DateTime
        ' Joins the short date text and the start time text into one string and parses it back.
        ' ToShortDateString and DateTime.Parse both use the current culture, so the date is read
        ' in the same format it was written.
        startDateTime = DateTime.Parse(Me.SelectedTrainingEvent.ScheduledDate.ToShortDateString + ", " + Me.SelectedTrainingEvent.ScheduledStartTime.ToString)
        ' The end time is parsed against the same scheduled date, so the meeting starts and ends
        ' on one day.
        Dim appointment As New Meeting With {.ID = Me.SelectedTrainingEvent.ID,
                                                    .StartTime = startDateTime,
                                                    .Subject = Me.SelectedTrainingEvent.Title,
                                                    .EndTime = DateTime.Parse(Me.SelectedTrainingEvent.ScheduledDate.ToShortDateString + ", " + Me.SelectedTrainingEvent.ScheduledEndTime.ToString)}
        VendorShell.RedirectToVendorTrainingEventDetails(appointment)
    End Sub

    Public Sub OnAddVendorTraining(obj As Object)
        ' Only the ID is set, to -1; unlike OnOpenTraining, no times or subject are passed.
        Dim appointment As New Meeting With {.ID = -1}
        VendorShell.RedirectToVendorTrainingEventDetails(appointment)
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

End Class
