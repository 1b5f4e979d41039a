' Presents upcoming open vendor training events and lets the user either open an event's details
' or start adding the current vendor to the selected event. The constructor loads the event list,
' narrowed to the signed-in vendor when there is one. Setting SelectedTrainingEvent reads the
' event's vendor training history to relabel the add button, then raises notifications so bindings
' re-read the selection flag and the add command. Opening converts the event into a Meeting and
' redirects through VendorShell; adding publishes a navigation event that shows an attendee popup.
Imports System.Windows.Input
Imports Tormevo.Model

Public Class OpenVendorTrainingSchedule
  Inherits ViewModelBase


#Region " Fields and Properties "

  Private m_SearchResults As List(Of StaffEvent)
  Private m_SelectedTrainingEvent As StaffEvent
  Private m_AddAttendeesToVendorTraining As AddAttendeesToVendorTrainingPopup
  Private m_AddVendorButtonText As String = "Add vendor to selected event"

  ''' <summary>
  ''' Passed unchanged into the attendee popup when a vendor is added; nothing in this class sets
  ''' it.
  ''' </summary>
  Public Property AuthorizationStep As VendorAuthorizationStep

  Public Property SearchResults As List(Of StaffEvent)
    Get
      Return Me.m_SearchResults
    End Get
    Set(ByVal value As List(Of StaffEvent))
      Me.m_SearchResults = value
      Me.RaisePropertyChanged("SearchResults")
    End Set
  End Property


    Public Property SelectedTrainingEvent As StaffEvent
        Get
            Return Me.m_SelectedTrainingEvent
        End Get

        Set(ByVal value As StaffEvent)
            Me.m_SelectedTrainingEvent = value

            ' The history lookup needs both a selected event and a signed-in vendor; clearing the
            ' selection or having no vendor resets the button to the add text.
            If Me.m_SelectedTrainingEvent IsNot Nothing AndAlso VendorShell.CurrentVendor IsNot Nothing Then
                Dim VendorFound As Boolean
                Dim CurrentVendorID As Integer = VendorShell.CurrentVendor.ID
                Dim VThistory As List(Of VendorTrainingEventHistory) = DataServicesFactory.GetAppointmentDataService.GetVendorTrainingEventHistoryForEvent(m_SelectedTrainingEvent.ID)
                ' Only a history row that is marked Registered and belongs to the current vendor
                ' counts; unregistered rows for the same vendor leave the add text in place.
                Dim VTCurrentVendor = (From i In VThistory Where i.Registered = True AndAlso i.VendorID = CurrentVendorID).FirstOrDefault()
                If VTCurrentVendor IsNot Nothing Then
                    VendorFound = True
                End If

                If VendorFound Then
                    AddVendorButtonText = "Vendor is registered for this event."
                Else
                    AddVendorButtonText = "Add vendor to selected event"
                End If
            Else
                AddVendorButtonText = "Add vendor to selected event"
            End If

            ' Raising the command's name makes bound controls fetch a fresh RelayCommand, so its
            ' enabled state is re-evaluated after the selection changes.
            Me.RaisePropertyChanged("SelectedTrainingEvent", "IsItemSelected", "AddVendorToTrainingCommand")
        End Set
    End Property

    Public ReadOnly Property IsItemSelected As Boolean
        Get
            ' True only with a selection and the same access check the add command uses.
            Return Me.m_SelectedTrainingEvent IsNot Nothing AndAlso Me.CanAddVendorToTraining(Nothing)
        End Get
    End Property

    Public Property AddVendorButtonText As String
        Get
            Return Me.m_AddVendorButtonText
        End Get
        Set(ByVal value As String)
            Me.m_AddVendorButtonText = value
            Me.RaisePropertyChanged("AddVendorButtonText")
        End Set
    End Property

  Public Property AddAttendeesToVendorTraining As AddAttendeesToVendorTrainingPopup
    Get
      Return Me.m_AddAttendeesToVendorTraining
    End Get
    Set(ByVal value As AddAttendeesToVendorTrainingPopup)
      Me.m_AddAttendeesToVendorTraining = value
      Me.RaisePropertyChanged("AddAttendeesToVendorTraining")
    End Set
  End Property
#End Region

#Region " Constructors "

  Public Sub New()
    'Here is where we flag vendorID. If a vendor is signed in, they are the only one who should see their own training.
    If VendorShell.CurrentVendor Is Nothing Then
      SearchResults = StaffEvent.GetFutureOpenVendorTrainingEvents()
    Else
      ' With a vendor signed in, the search is given that vendor's ID in a one-element array so
      ' only its events are listed.
      SearchResults = StaffEvent.GetFutureOpenVendorTrainingEvents({VendorShell.CurrentVendor.ID})
    End If
    Me.HelpLink = Help.Open_Vendor_Training_Schedule
  End Sub

#End Region

#Region " Public Commands "

  Public ReadOnly Property OpenTrainingCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Me.OnOpenTraining, Function() SecurityManager.HasAccess(Security.SystemFunction.DoorwayVendorUserPlus, True))
    End Get
  End Property

  Public ReadOnly Property AddVendorToTrainingCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Me.OnAddVendorToTraining, AddressOf Me.CanAddVendorToTraining)
    End Get
  End Property

  Private Function CanAddVendorToTraining(param As Object) As Boolean
    Return SecurityManager.HasAccess(Security.SystemFunction.DoorwayVendorUserPlus, True)
  End Function

  Public ReadOnly Property BPCancelCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Me.OnCancel)
    End Get
  End Property

  ''' <summary>
  ''' Keeps each of the event's representatives that has at least one association to VendorID. Exit
  ''' For stops after the first match, so a representative linked twice is added once.
  ''' Representatives without an association list are skipped, and an empty list is returned when
  ''' none match.
  ''' </summary>
  Public Function GetStaffVendorRepsByVendor(_StaffEvent As StaffEvent, VendorID As Integer) As List(Of Model.VendorRepresentative)
    Dim VendorRepList As List(Of Model.VendorRepresentative) = New List(Of Model.VendorRepresentative)
    For Each _VsModel As Model.VendorRepresentative In _StaffEvent.VendorRepresentatives

      If _VsModel.VendorToVendorRepresentatives IsNot Nothing Then

        For Each VendorAssociation As VendorToVendorRepresentative In _VsModel.VendorToVendorRepresentatives
          If VendorAssociation.VendorID = VendorID Then
            VendorRepList.Add(_VsModel)
            Exit For
          End If
        Next
      End If
    Next

    Return VendorRepList
  End Function

  Public Sub OnOpenTraining(ByVal obj As Object)
    ' Without a selection nothing is built and no redirect happens.
    If IsNothing(Me.SelectedTrainingEvent) Then Exit Sub

    Dim StartDateToParse As Date
    StartDateToParse = New Date
    ' Joins the short date text, a comma and the start time text into one string, then parses it
    ' back so the Meeting carries the date and time together.
    StartDateToParse = DateTime.Parse(Me.SelectedTrainingEvent.ScheduledDate.ToShortDateString() & ", " & Me.SelectedTrainingEvent.ScheduledStartTime.ToString)
    ' EndTime is parsed the same way, joining the scheduled date with the end time's text.
    Dim _Meeting = New Meeting() With {.ID = Me.SelectedTrainingEvent.ID, .StartTime = StartDateToParse, .Subject = Me.SelectedTrainingEvent.Title, .EndTime = DateTime.Parse(Me.SelectedTrainingEvent.ScheduledDate.ToShortDateString() & ", " & Me.SelectedTrainingEvent.ScheduledEndTime.ToString)}

    VendorShell.RedirectToVendorTrainingEventDetails(_Meeting)

  End Sub

  Public Sub OnAddVendorToTraining(ByVal obj As Object)

    ' Builds the popup from the selected event's ID, the signed-in vendor and AuthorizationStep,
    ' then hands it to navigation as the view model for the named view.
    Me.AddAttendeesToVendorTraining = New AddAttendeesToVendorTrainingPopup(Me.m_SelectedTrainingEvent.ID, VendorShell.CurrentVendor, Me.AuthorizationStep)
    Dim NavigateEvent As Clinic.ViewModel.Events.NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateEvent)()
    Dim Payload As Clinic.ViewModel.Events.NavMgrNavigationPayload = New Clinic.ViewModel.Events.NavMgrNavigationPayload()
    ' The view is chosen by this name string, paired with the popup view model assigned next.
    Payload.View = "AddAttendeesToVendorTrainingPopup"
    Payload.ViewModel = Me.AddAttendeesToVendorTraining
    NavigateEvent.Publish(Payload)

  End Sub

  Private Sub OnCancel(ByVal NavigateTo As Object)
    ' Returns to the previous view rather than navigating to a named one.
    VendorShell.NavigateBack(Nothing)
  End Sub
#End Region


End Class
