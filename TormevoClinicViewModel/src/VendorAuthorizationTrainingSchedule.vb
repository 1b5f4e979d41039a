''' <summary>
''' Builds the list of upcoming vendor authorization training events for the current vendor and
''' tracks which one is selected. The constructor runs Initialize, which loads open future events
''' and keeps those with a state agency or belonging to the selected local agency. It reloads each
''' event's details to compute remaining seats, sorts the list by local agency and preselects the
''' first event matching the vendor's own local agency. IsItemSelected looks up the chosen event
''' again to decide whether more attendees may be added, using the event's capacity and a per-vendor
''' cap from system configuration. The commands open the details screen for an existing or new
''' event, open the add-attendees popup through the event aggregator, or navigate back.
''' </summary>
Public Class VendorAuthorizationTrainingSchedule
    Inherits ViewModelBase

#Region " Fields "

    ''' <summary>
    ''' Replaced as a whole in Initialize, and each entry carries a seat count computed when it was
    ''' built.
    ''' </summary>
    Private m_SearchResults As List(Of Tormevo.Clinic.ViewModel.AuthVendorTrainingSearchResult)
    Private m_SelectedTrainingEvent As Tormevo.Clinic.ViewModel.AuthVendorTrainingSearchResult
    ''' <summary>
    ''' Holds the popup view model created by OnAddVendorToTraining, so the published navigation
    ''' payload and this property refer to the same instance.
    ''' </summary>
    Private m_AddAttendeesToVendorTraining As Tormevo.Clinic.ViewModel.AddAttendeesToVendorTrainingPopup

#End Region

#Region " Properties "

    Public Property AuthorizationStep As Tormevo.Clinic.ViewModel.VendorAuthorizationStep

    Public Property SearchResults As List(Of Tormevo.Clinic.ViewModel.AuthVendorTrainingSearchResult)
        Get
            Return m_SearchResults
        End Get
        Set(value As List(Of Tormevo.Clinic.ViewModel.AuthVendorTrainingSearchResult))
            m_SearchResults = value
            RaisePropertyChanged("SearchResults")
        End Set
    End Property

    Public Property SelectedTrainingEvent As Tormevo.Clinic.ViewModel.AuthVendorTrainingSearchResult
        Get
            Return m_SelectedTrainingEvent
        End Get
        Set(value As Tormevo.Clinic.ViewModel.AuthVendorTrainingSearchResult)
            m_SelectedTrainingEvent = value
            RaisePropertyChanged("SelectedTrainingEvent")
            RaisePropertyChanged("IsItemSelected")
        End Set
    End Property

    ''' <summary>
    ''' Reloads the selected event on every read rather than trusting the cached SeatsAvailable.
    ''' With capacity 10 and 10 representatives it returns False. With capacity 10, 4
    ''' representatives, 2 of them tied to the current vendor and a per-vendor maximum of 2, it also
    ''' returns False. It returns True only when both limits still leave room.
    ''' </summary>
    Public ReadOnly Property IsItemSelected As Boolean
        Get
            If IsNothing(m_SelectedTrainingEvent) Then Return False
            Dim staffTrainingEvent As Tormevo.Model.StaffEvent
            staffTrainingEvent = Tormevo.Model.StaffEvent.GetTrainingEvent2(m_SelectedTrainingEvent.ID)
            If staffTrainingEvent.VendorRepresentatives.Count >= staffTrainingEvent.Capacity Then
                Return False
            Else
                Dim staffVendorRepsByVendor As List(Of Tormevo.Model.VendorRepresentative)
                ' Counts only the representatives linked to the vendor currently shown in the
                ' shell, not everyone signed up.
                staffVendorRepsByVendor = Me.GetStaffVendorRepsByVendor(staffTrainingEvent, VendorShell.CurrentVendor.ID)
                If staffVendorRepsByVendor.Count >= Tormevo.Model.SystemConfiguration.Current.MaxTrainingEventParticipantsPerVendor Then Return False
            End If
            Return True
        End Get
    End Property

    Public Property AddAttendeesToVendorTraining As Tormevo.Clinic.ViewModel.AddAttendeesToVendorTrainingPopup
        Get
            Return m_AddAttendeesToVendorTraining
        End Get
        Set(value As Tormevo.Clinic.ViewModel.AddAttendeesToVendorTrainingPopup)
            m_AddAttendeesToVendorTraining = value
            RaisePropertyChanged("AddAttendeesToVendorTraining")
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        Me.Initialize()
    End Sub

#End Region

#Region " Commands "

    ''' <summary>
    ''' Each read builds a new RelayCommand, and the three training commands share the same access
    ''' check, so a denied right disables opening, adding and signing up alike.
    ''' </summary>
    Public ReadOnly Property OpenTrainingCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnOpenTraining, Function() SecurityManager.HasAccess(23010, True))
        End Get
    End Property

    Public ReadOnly Property AddVendorTrainingCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddVendorTraining, Function() SecurityManager.HasAccess(23010, True))
        End Get
    End Property

    Public ReadOnly Property AddVendorToTrainingCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddVendorToTraining, Function() SecurityManager.HasAccess(23010, True))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region " Methods "

    Private Sub Initialize()

        'get the all future training events
        Dim staffTrainingEvent As List(Of Tormevo.Model.StaffEvent)
        staffTrainingEvent = Tormevo.Model.StaffEvent.GetFutureOpenVendorAuthorizationTrainingEvents()
        'filter to only vendor authorization events
        Dim trainingResults As List(Of Tormevo.Model.StaffEvent)
        ' Keeps every event with a state agency. An event without one is kept only when its local
        ' agency is set and equals the user's selected local agency. The null check before .Value
        ' stops unset local agencies from being read.
        trainingResults = staffTrainingEvent.Where(Function(_SR) Not IsNothing(_SR.StateAgencyID) Or ((IsNothing(_SR.StateAgencyID)) AndAlso (Not IsNothing(_SR.LocalAgencyID)) AndAlso (_SR.LocalAgencyID.Value = Tormevo.Model.AppUser.SelectedLocalAgency.ID))).ToList()

        'search through training results to find events for the current vendor - loosely based on the old search for classes query
        Me.SearchResults = New List(Of Tormevo.Clinic.ViewModel.AuthVendorTrainingSearchResult)
        For Each trainingEvent As Tormevo.Model.StaffEvent In trainingResults
            'add to the new search results list containing additional properties
            Dim staffTrainingEventDetails As Tormevo.Model.StaffEvent
            ' A second lookup per event loads its representative list. For example, capacity 20
            ' with 5 representatives stores 15 seats available.
            staffTrainingEventDetails = Tormevo.Model.StaffEvent.GetTrainingEvent2(trainingEvent.ID)

            Dim newTrainingEvent As New Tormevo.Clinic.ViewModel.AuthVendorTrainingSearchResult With {
                .ID = trainingEvent.ID,
                .ScheduledDate = trainingEvent.ScheduledDate,
                .ScheduledStartTime = trainingEvent.ScheduledStartTime,
                .LocalAgencyID = trainingEvent.LocalAgencyID,
                .ScheduledEndTime = trainingEvent.ScheduledEndTime,
                .Title = trainingEvent.Title,
                .Description = trainingEvent.Description,
                .LocationText = trainingEvent.LocationText,
                .SeatsAvailable = trainingEvent.Capacity - staffTrainingEventDetails.VendorRepresentatives.Count
            }
            Me.SearchResults.Add(newTrainingEvent)
        Next

        'order search results by local agency
        Me.SearchResults = SearchResults.OrderBy(Function(_S) _S.LocalAgencyID).ToList()

        'select the event based on the agency if applicable
        If Not IsNothing(VendorShell.CurrentVendor.LocalAgencyID) AndAlso VendorShell.CurrentVendor.LocalAgencyID > 0 Then
            For Each event1 In SearchResults
                If event1.LocalAgencyID = VendorShell.CurrentVendor.LocalAgencyID Then
                    m_SelectedTrainingEvent = event1
                    Exit For
                End If
            Next
        End If

        ' If the vendor has no sign-up-for-training step, AuthorizationStep stays Nothing and is
        ' passed to the attendees popup as it is.
        Dim modelStep As Tormevo.Model.VendorAuthorizationStep = Tormevo.Model.Vendor.GetCurrentSystemDefinedAuthorizationStep(VendorShell.CurrentVendor, Tormevo.Model.VendorAuthorization.SystemVendorAuthorizationSteps.SignUpForTraining, False)
        If Not modelStep Is Nothing Then
            Me.AuthorizationStep = VendorAuthorizationStep.ConvertModelStepToVMStep(modelStep)
        End If

        'setup help
        Me.HelpLink = Help.Open_Vendor_Training_Schedule
    End Sub

    Public Sub OnOpenTraining(obj As Object)
        If IsNothing(Me.SelectedTrainingEvent) Then Return
        Dim _DateTime As DateTime = New DateTime
        ' Builds start and end values by joining the short date text with the time text and
        ' parsing the result. This depends on the current culture reading back its own short date
        ' format.
        _DateTime = DateTime.Parse(Me.SelectedTrainingEvent.ScheduledDate.ToShortDateString() & ", " & Me.SelectedTrainingEvent.ScheduledStartTime.ToString())
        Dim m As New Meeting With {.ID = Me.SelectedTrainingEvent.ID, .StartTime = _DateTime, .Subject = Me.SelectedTrainingEvent.Title, .EndTime = DateTime.Parse(Me.SelectedTrainingEvent.ScheduledDate.ToShortDateString() & ", " & Me.SelectedTrainingEvent.ScheduledEndTime.ToString())}
        VendorShell.RedirectToVendorTrainingEventDetails(m)
    End Sub

    Public Sub OnAddVendorTraining(obj As Object)
        Dim _DateTime As DateTime = New DateTime
        ' A new event defaults to today at 08:00, and -1 is passed as the ID instead of the
        ' existing event ID used by OnOpenTraining.
        _DateTime = DateTime.Parse(Tormevo.Model.TormevoDate.Today.ToShortDateString() & ", " & "08:00:00")
        Dim m As New Meeting With {.ID = -1, .StartTime = _DateTime}
        VendorShell.RedirectToVendorTrainingEventDetails(m)
    End Sub

    Public Sub OnAddVendorToTraining(obj As Object)
        If IsNothing(m_SelectedTrainingEvent) Then Return
        Me.AddAttendeesToVendorTraining = New Tormevo.Clinic.ViewModel.AddAttendeesToVendorTrainingPopup(m_SelectedTrainingEvent.ID, VendorShell.CurrentVendor, Me.AuthorizationStep)
        ' Navigation happens by publishing a payload naming the view and its view model, not by
        ' opening the popup directly.
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.NavigationManagerNavigateEvent)().Publish(New Tormevo.Clinic.ViewModel.Events.NavMgrNavigationPayload With {.View = "AddAttendeesToVendorTrainingPopup", .ViewModel = Me.AddAttendeesToVendorTraining})
    End Sub

    ''' <summary>
    ''' Returns each representative of the event who has at least one link to VendorID. Exit For
    ''' stops after the first matching link, so a representative linked to the vendor twice is
    ''' counted once. Representatives whose link collection is Nothing are skipped.
    ''' </summary>
    Public Function GetStaffVendorRepsByVendor(_StaffEvent As Tormevo.Model.StaffEvent, VendorID As Integer) As List(Of Tormevo.Model.VendorRepresentative)
        Dim vendorReps As New List(Of Tormevo.Model.VendorRepresentative)
        For Each vr As Tormevo.Model.VendorRepresentative In _StaffEvent.VendorRepresentatives
            If Not vr.VendorToVendorRepresentatives Is Nothing Then
                For Each vtvr As Tormevo.Model.VendorToVendorRepresentative In vr.VendorToVendorRepresentatives
                    If vtvr.VendorID = VendorID Then
                        vendorReps.Add(vr)
                        Exit For
                    End If
                Next
            End If
        Next
        Return vendorReps
    End Function

    ''' <summary>
    ''' The argument is ignored, and the shell always steps back one screen.
    ''' </summary>
    Private Sub OnCancel(NavigateTo As Object)
        VendorShell.NavigateBack(Nothing)
    End Sub


#End Region

End Class

''' <summary>
''' Extends StaffEvent with a seat count for display in the schedule list.
''' </summary>
Public Class AuthVendorTrainingSearchResult
    Inherits Tormevo.Model.StaffEvent

    Private m_SeatsAvailable As Integer

    ''' <summary>
    ''' The setter raises no change notification, so the value is set once when Initialize builds
    ''' the entry and does not refresh on screen.
    ''' </summary>
    Public Property SeatsAvailable As Integer
        Get
            Return m_SeatsAvailable
        End Get
        Set(value As Integer)
            m_SeatsAvailable = value
        End Set
    End Property

End Class
