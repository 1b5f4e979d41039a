' Shows the training events a vendor is registered for, alongside future open events they can
' still be invited to, and records registrations for the invitations that are ticked. The
' constructor fetches both sets and separates them using the vendor's registered histories. It
' then maps each StaffEvent to a TrainingEventTypeVM row and subscribes to the Shared
' TrainingEventSelected event, so ticking any row marks the page dirty. Invite writes a registered
' history for each ticked available row. Cancel asks for confirmation when the page is dirty, and
' Yes runs the invite path. Setting ShowPopup re-attaches or drops the shared handler.
Imports Microsoft.Practices.Composite.Events
Imports Tormevo.Clinic.Model
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports System.Collections.Generic
Imports Tormevo.Framework
Public Class InviteTrainingPopupVM
    Inherits ViewModelBase
    Private m_VendorID As Integer
    Private m_HasTrainingAvailable As Boolean
    ''' <summary>
    ''' Stays Nothing when no future event remains after filtering, which is why OnInviteSelected
    ''' checks it before looping.
    ''' </summary>
    Private m_AvailableTrainingEvents As ThreadSafeObservableCollection(Of TrainingEventTypeVM)
    Private m_CurrentVendorTrainingEvents As ThreadSafeObservableCollection(Of TrainingEventTypeVM)
    Private m_ShowPopup As Boolean

    Public Sub New(ByVal VendorID As Integer)
        HelpLink = Help.Register_Vendor_for_Training
        m_VendorID = VendorID

        ' Starting pool of future open events; events the vendor is registered for are removed
        ' from it further down.
        Dim allUpcomingVendorTrainingEvents As List(Of StaffEvent) = StaffEvent.GetFutureOpenVendorTrainingEvents(New Integer() {VendorID})
        Dim pastAndFutureVendorAppointmentEvents As List(Of StaffEvent)

        Dim srchCriteria = New Model.ScheduledVendorTrainingEventSearchCriteria
        srchCriteria.VendorID = VendorID
        srchCriteria.StartDate = Today
        srchCriteria.IsDefaultSearch = True

        ' Searches from today for this vendor; only results with a registered history for the
        ' vendor survive the filter below.
        pastAndFutureVendorAppointmentEvents = AppointmentModule.VendorTrainingAppointmentSearch(srchCriteria)

        'find the events that the VendorID is already invited to. 
        Dim listOfAlreadySignedUpEventIDs As New List(Of Integer)
        For Each anApptEvent In pastAndFutureVendorAppointmentEvents
            Dim idOfEvent = anApptEvent.ID
            ' Only a history for this vendor with Registered True counts. For example, if event 42
            ' has a history for this vendor with Registered False, 42 is not added, so it leaves
            ' the current list and stays available if the open-events call returned it.
            Dim matchingVendorHistory = anApptEvent.VendorTrainingEventHistories.FirstOrDefault(Function(m) m.VendorID = m_VendorID AndAlso m.Registered = True)
            If matchingVendorHistory IsNot Nothing Then
                listOfAlreadySignedUpEventIDs.Add(idOfEvent)
            End If
        Next

        'keep only the events the VendorID is already signed up for. 
        'all the events in pastAndFutureVendorAppointmentEvents are stored in the StaffEvent table.
        pastAndFutureVendorAppointmentEvents = (From apptEvent In pastAndFutureVendorAppointmentEvents
                                                Where listOfAlreadySignedUpEventIDs.Contains(apptEvent.ID)).ToList

        'take all the future events in the entire system and filter out the ones affiliated with the VendorId as determined by the tables 
        'VendorTrainingEventHistory and StaffEvent. all event which the VendorId is registered for will appear in VendorTrainingEventHistory and StaffEvent table
        'and must be filtered out of the full list of avail. training events.
        allUpcomingVendorTrainingEvents = (From singleFutureTrainingEvent In allUpcomingVendorTrainingEvents
                                           Where Not listOfAlreadySignedUpEventIDs.Contains(singleFutureTrainingEvent.ID)).ToList


        ' Current rows are built from the filtered search results, so each one has at least one
        ' registered history for this vendor.
        CurrentVendorTrainingEvents = New ThreadSafeObservableCollection(Of TrainingEventTypeVM)(pastAndFutureVendorAppointmentEvents.ConvertAll(Of TrainingEventTypeVM)( _
                Function(x As StaffEvent)
                    Dim ev As New TrainingEventTypeVM
                    ev.ID = x.ID
                    ev.EventDate = x.ScheduledDate
                    ev.Capacity = x.Capacity
                    ev.EventLocation = x.LocationText
                    ev.EventType = x.ctTrainingEventType.Name
                    ' A missing agency becomes an empty string so the row shows a blank value
                    ' rather than failing.
                    ev.LocalAgency = If(x.LocalAgency Is Nothing, "", x.LocalAgency.DisplayName)

                    ' The status is read only when exactly one history exists. With zero or
                    ' several histories, for example when another vendor's history is also
                    ' attached, the status is "Unknown".
                    If x.VendorTrainingEventHistories.Count = 1 Then
                        If x.VendorTrainingEventHistories.Item(0).Registered Then
                            ev.Status = Model.VendorTrainingHistoryStatus.Registered.StringValue
                        Else
                            ev.Status = Model.VendorTrainingHistoryStatus.Cancelled.StringValue
                        End If
                    Else
                        ev.Status = "Unknown"
                    End If

                    ev.Title = x.Title

                    Return ev
                End Function))


        ' With no candidates, AvailableTrainingEvents is left unassigned, and HasTrainingAvailable
        ' reports False.
        If allUpcomingVendorTrainingEvents.Count > 0 Then

            AvailableTrainingEvents = New ThreadSafeObservableCollection(Of TrainingEventTypeVM)(allUpcomingVendorTrainingEvents.ConvertAll(Of TrainingEventTypeVM)( _
                    Function(x As StaffEvent)
                        Dim ev As New TrainingEventTypeVM
                        ev.ID = x.ID
                        ev.EventDate = x.ScheduledDate
                        ev.Capacity = x.Capacity
                        ev.EventLocation = x.LocationText
                        ev.EventType = x.ctTrainingEventType.Name
                        ev.LocalAgency = If(x.LocalAgency Is Nothing, "", x.LocalAgency.DisplayName)
                        ' Available rows have no registration for this vendor, so no status is
                        ' derived for them.
                        ev.Status = "Unknown"
                        ev.Title = x.Title
                        Return ev
                    End Function))

            HasTrainingAvailable = True
        Else
            HasTrainingAvailable = False
        End If

        ' TrainingEventSelected is Shared, so a change to IsInvited on any TrainingEventTypeVM
        ' instance marks this popup dirty while it is shown. ShowPopup removes the handler when
        ' the popup closes.
        AddHandler TrainingEventTypeVM.TrainingEventSelected, AddressOf UpdateDirtyFlag
    End Sub

    Public Property HasTrainingAvailable As Boolean
        Set(ByVal value As Boolean)
            m_HasTrainingAvailable = value
            RaisePropertyChanged("HasTrainingAvailable")
        End Set
        Get
            Return m_HasTrainingAvailable
        End Get
    End Property

    Public Property AvailableTrainingEvents As ThreadSafeObservableCollection(Of TrainingEventTypeVM)
        Set(ByVal value As ThreadSafeObservableCollection(Of TrainingEventTypeVM))
            m_AvailableTrainingEvents = value
            RaisePropertyChanged("AvailableTrainingEvents")
        End Set
        Get
            Return m_AvailableTrainingEvents
        End Get
    End Property

    Public Property CurrentVendorTrainingEvents As ThreadSafeObservableCollection(Of TrainingEventTypeVM)
        Set(ByVal value As ThreadSafeObservableCollection(Of TrainingEventTypeVM))
            m_CurrentVendorTrainingEvents = value
            RaisePropertyChanged("CurrentVendorTrainingEvents")
        End Set
        Get
            Return m_CurrentVendorTrainingEvents
        End Get
    End Property

    ''' <summary>
    ''' The handler is removed before it is added so that repeated True assignments, including the
    ''' first one after the constructor's AddHandler, leave exactly one subscription. A False
    ''' assignment leaves none, so ticks in other popups no longer mark this one dirty.
    ''' </summary>
    Public Property ShowPopup As Boolean
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RemoveHandler TrainingEventTypeVM.TrainingEventSelected, AddressOf UpdateDirtyFlag
            If value Then AddHandler TrainingEventTypeVM.TrainingEventSelected, AddressOf UpdateDirtyFlag
            RaisePropertyChanged("ShowPopup")
        End Set
        Get
            Return m_ShowPopup
        End Get
    End Property

    Public ReadOnly Property InviteSelectedCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnInviteSelected)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Only ticked rows from AvailableTrainingEvents produce a history; IsInvited on current rows
    ''' is ignored. Each history is a new registered record for this vendor passed to
    ''' AddOrUpdateVendorTrainingEventHistory. The lists are not rebuilt afterwards.
    ''' </summary>
    Private Sub OnInviteSelected(ByVal Param As Object)

        If AvailableTrainingEvents IsNot Nothing Then
        For Each trainingEventType As TrainingEventTypeVM In AvailableTrainingEvents
            If trainingEventType.IsInvited Then
                Dim newTrainingHistory As New Model.VendorTrainingEventHistory
                newTrainingHistory.StaffEventID = trainingEventType.ID
                newTrainingHistory.VendorID = m_VendorID
                newTrainingHistory.Registered = True
                Model.VendorTrainingEventHistory.AddOrUpdateVendorTrainingEventHistory(newTrainingHistory)
            End If
        Next
        End If

        ' Dirty is cleared before hiding, so reopening the same instance does not prompt on
        ' cancel.
        PageIsDirty = False
        ShowPopup = False

    End Sub

    Private Sub UpdateDirtyFlag()
        PageIsDirty = True
    End Sub

    ''' <summary>
    ''' Without changes, the popup closes immediately with no prompt.
    ''' </summary>
    Private Sub OnCancel(ByVal value As Object)
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf CancelConfirmation, False)
        Else
            ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' No discards the changes by clearing validation state and the dirty flag before hiding. Yes
    ''' saves through OnInviteSelected. Any other result leaves the popup open.
    ''' </summary>
    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            PageIsDirty = False
            OnInviteSelected(Nothing)
        End If
    End Sub

End Class

''' <summary>
''' One row in either list. Only IsInvited notifies anyone, and it does so through the class-wide
''' event.
''' </summary>
Public Class TrainingEventTypeVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Shared, so a change to IsInvited on any instance reaches every popup subscribed at that
    ''' moment.
    ''' </summary>
    Public Shared Event TrainingEventSelected()

    Public Property ID As Integer
    Public Property EventType As String
    Public Property Title As String
    Public Property EventDate As Date
    Public Property EventLocation As String
    Public Property LocalAgency As String
    Public Property Capacity As Integer
    Public Property Status As String
    Private m_IsInvited As Boolean
    Public Property IsInvited As Boolean
        Set(ByVal value As Boolean)
            m_IsInvited = value
            ' Raised on every assignment, even when the value is unchanged, and no PropertyChanged
            ' is raised for IsInvited.
            RaiseEvent TrainingEventSelected()
        End Set
        Get
            Return m_IsInvited
        End Get
    End Property

End Class
