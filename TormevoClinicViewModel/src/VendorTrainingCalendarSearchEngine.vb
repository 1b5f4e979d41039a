' Builds the vendor training calendar for a date range as a SummaryDaySummary. Search fills
' ScheduledVendorTrainingEventSearchCriteria according to CalendarSearchType, fetches the events
' through AppointmentModule.VendorTrainingAppointmentSearch and hands them to
' BuildVendorTrainingCalendarData. That method splits the events into state-agency events and
' per-local-agency events and calls ContinueBuildCalendarData once per location.
' ContinueBuildCalendarData groups the events by scheduled date, finds or creates one SummaryDay
' per date and group and one location ResourceDay inside it, then calls AddStaffEventToResourceDay
' to turn each event into a Meeting. All calls for one search add into the same SummaryDaySummary.
Imports Tormevo.Model
Imports Tormevo.Framework

Public Class VendorTrainingCalendarSearchEngine
  Inherits MasterCalendarSearchEngine

  Private m_ListOfHolidaysAndNonWorkDays As List(Of Tuple(Of Integer, Date))
  Private m_HolidayAndNonWorkDaysResourceDays As List(Of IResourceDay)
  Private m_ListOfNonWorkDaysOfWeek As List(Of DayOfWeek)
  Private m_ListOfHoliDays As List(Of Date)
  Private m_HoliDays As List(Of Holiday)
  Private m_FirstDayofWeek As DayOfWeek
  Private m_CalendarSearchType As VendorTrainingMasterCalendarSearchType
  Private m_LocationContext As LocationContext

  Public Property CalendarSearchType() As VendorTrainingMasterCalendarSearchType
    Get
      Return m_CalendarSearchType
    End Get
    Set(ByVal value As VendorTrainingMasterCalendarSearchType)
      m_CalendarSearchType = value
    End Set
  End Property

  ''' <summary>
  ''' Returns Nothing when CalendarSearchType matches neither case, because Return_CalendarData is
  ''' only assigned inside the two branches. Only the scheduled search publishes a status message;
  ''' the default search returns silently.
  ''' </summary>
  Public Overrides Function Search(ByVal Criteria As CalendarSearchCriteriaBase) As SummaryDaySummary

    CalendarSearchCriteria = Criteria
    Dim Return_CalendarData As SummaryDaySummary = Nothing
    Dim Event_StatusMessageEventArgs As Tormevo.Clinic.ViewModel.Events.StatusMessageEventArgs = Nothing

    CalendarSearchCriteria = Criteria

    'Retrieve the Search Criteria and store in the local object

    Select Case Me.CalendarSearchType

      Case VendorTrainingMasterCalendarSearchType.DefaultVendorTrainingEventSearch

        Dim ScheduledEventSearchCriteria As New Tormevo.Model.ScheduledVendorTrainingEventSearchCriteria
        With ScheduledEventSearchCriteria
          .StartDate = Criteria.StartDate
          .EndDate = Criteria.EndDate
        End With

        ScheduledEventSearchCriteria.LocalAgencyID = 0  'Set to 0 to search for training events for the State Agency
        ' The default search always targets the state agency currently selected by the application
        ' user, whatever groups the criteria hold.
        ScheduledEventSearchCriteria.StateAgencyID = AppUser.SelectedStateAgency.ID
        ScheduledEventSearchCriteria.IsDefaultSearch = True
        Return_CalendarData = Me.BuildVendorTrainingCalendarData(AppointmentModule.VendorTrainingAppointmentSearch(ScheduledEventSearchCriteria))

      Case VendorTrainingMasterCalendarSearchType.ScheduledVendorTrainingEventSearch

        Dim ScheduledEventSearchCriteria As New Tormevo.Model.ScheduledVendorTrainingEventSearchCriteria
        With ScheduledEventSearchCriteria
          .StartDate = Criteria.StartDate
          .EndDate = Criteria.EndDate
        End With

        ' Only the first selected sub type narrows the search; with none, TrainingTypeID keeps its
        ' default.
        If Criteria.ScheduledEventSubTypes.Count > 0 Then
          ScheduledEventSearchCriteria.TrainingTypeID = Criteria.ScheduledEventSubTypes(0).ID
        End If

        'Coded for only one group.  If trainings can eventually be scheduled for multiple locations then change this code.
        If Criteria.Groups(0).GroupType = CalendarGroupType.StateAgency Then
          ' Only the first group decides the location, so Groups must hold at least one entry; a
          ' state-agency group fills StateAgencyID and any other group type fills LocalAgencyID.
          ScheduledEventSearchCriteria.StateAgencyID = Criteria.Groups(0).ID
        Else
          ScheduledEventSearchCriteria.LocalAgencyID = Criteria.Groups(0).ID
        End If

        Return_CalendarData = Me.BuildVendorTrainingCalendarData(AppointmentModule.VendorTrainingAppointmentSearch(ScheduledEventSearchCriteria))

        ' The message depends on whether the built calendar reports any scheduled events, so an
        ' empty or Nothing result gives the not-found text.
        If Return_CalendarData IsNot Nothing AndAlso Return_CalendarData.ScheduledEvents IsNot Nothing AndAlso
            Return_CalendarData.ScheduledEvents.Count > 0 Then
          Event_StatusMessageEventArgs = New Tormevo.Clinic.ViewModel.Events.StatusMessageEventArgs("Search completed.", Tormevo.Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
        Else
          Event_StatusMessageEventArgs =
              New Tormevo.Clinic.ViewModel.Events.StatusMessageEventArgs("No scheduled vendor training events found.", Tormevo.Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
        End If

        ' The message goes out through the shared event aggregator, so any subscriber to
        ' ShowStatusMessageBoxEvent shows it.
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.ShowStatusMessageBoxEvent). _
            Publish(Event_StatusMessageEventArgs)

    End Select

    Return Return_CalendarData

  End Function

  ''' <summary>
  ''' Events count as state-only when they have a state agency but neither clinic nor local agency.
  ''' They are added under the selected state agency only if the user passes the permission check.
  ''' Then every local agency available to the user gets its own pass, even one with no events.
  ''' </summary>
  Private Function BuildVendorTrainingCalendarData( _
   ByVal StaffEvents As IList(Of StaffEvent)) As SummaryDaySummary

    Dim Return_CalendarData As New SummaryDaySummary

    'split up state agency and local agency training event
    Dim lstStateEventsOnly = (From _Event In StaffEvents
                   Where Not _Event.ClinicID.HasValue AndAlso
                       Not _Event.LocalAgencyID.HasValue AndAlso _Event.StateAgencyID.HasValue
                   Select _Event).ToList

    ' The same permission code is passed to GetVendorAvailableLocalAgencies below, so one check
    ' controls both the state calendar and which local agencies are offered.
    If Tormevo.Clinic.ViewModel.SecurityManager.HasAccess(200042, True) Then
      Me.ContinueBuildCalendarData(Return_CalendarData, lstStateEventsOnly,
                                  Tormevo.Model.AppUser.SelectedStateAgency, True)
    End If

    Dim lstLocalEventsOnly = StaffEvents.Except(lstStateEventsOnly).ToList

    Dim lstLocalAgencies As List(Of LocalAgency)
    lstLocalAgencies = Tormevo.Model.AppUser.LoggedInUser. _
      GetVendorAvailableLocalAgencies(SecurityManager.HasAccess(200042, True), True)
    For Each la In lstLocalAgencies
      ' Copying the loop variable gives the query lambda its own variable for each iteration.
      Dim LocalAgency = la
      ' Filtering the full list by LocalAgencyID means an event that also has a ClinicID still
      ' lands under its local agency. Events whose local agency is not in the available list are
      ' not added at all.
      Dim lstEvents = (From SE In StaffEvents
                       Where SE.LocalAgencyID.HasValue AndAlso SE.LocalAgencyID.Value = LocalAgency.ID).ToList
      Me.ContinueBuildCalendarData(Return_CalendarData, lstEvents, la, False)
    Next

    Return Return_CalendarData

  End Function

  ''' <summary>
  ''' Location must be a StateAgency when IsStateData is True and a LocalAgency otherwise, because
  ''' it is converted to that type below. An empty or Nothing event list still adds one SummaryDay,
  ''' so the location always appears in the result.
  ''' </summary>
  Private Sub ContinueBuildCalendarData(ByVal _SummaryDays As SummaryDaySummary, ByVal StaffEvents As List(Of StaffEvent), _
                            ByVal Location As ModelBase, ByVal IsStateData As Boolean)

    Dim SummaryDay As SummaryDay
    Dim ResourceDay As IResourceDay

    Dim State As StateAgency = Nothing
    Dim LocalAgency As LocalAgency = Nothing
    If IsStateData Then
      State = Location
    Else
      LocalAgency = Location
    End If

    'Verify that there were some appointments returned from the WCF call 
    If Not StaffEvents Is Nothing AndAlso StaffEvents.Count > 0 Then

      'Loop thru the list of Appointments
      Dim StaffEventLINQResults = From _StaffEvent In StaffEvents
                                  Order By _StaffEvent.ScheduledDate
                                  Group By _StaffEvent.ScheduledDate Into Group

      For Each _Results In StaffEventLINQResults
        Dim _Date As Date = _Results.ScheduledDate

        'Does a Summary Day exist for this date?
        Dim _SummaryDay As ICalendarSummary
        If IsStateData Then
          ' SingleOrDefault relies on at most one SummaryDay per date and group. The code keeps
          ' that by adding a new day only when this lookup finds nothing.
          _SummaryDay = _SummaryDays.SingleOrDefault(Function(_SD) _SD.Date = _Date AndAlso
                          _SD.Group IsNot Nothing AndAlso
                          _SD.Group.GroupType = CalendarGroupType.StateAgency AndAlso
                          _SD.Group.ID = State.ID)
        Else
          _SummaryDay = _SummaryDays.SingleOrDefault(Function(_SD) _SD.Date = _Date AndAlso
                          _SD.Group IsNot Nothing AndAlso
                          _SD.Group.GroupType = CalendarGroupType.LocalAgency AndAlso
                          _SD.Group.ID = LocalAgency.ID)
        End If
        ' A new group is built from the location itself: the agency ID, its name and, for a local
        ' agency, its display name as the description.
        If _SummaryDay Is Nothing Then
          Dim G As CalendarGroup
          G = New CalendarGroup
          If IsStateData Then
            With G
              .ID = State.ID
              .Name = State.StateAgencyName
              .Description = State.StateAgencyName
              .GroupType = CalendarGroupType.StateAgency
            End With
          Else
            With G
              .ID = LocalAgency.ID
              .Name = LocalAgency.LocalAgencyName
              .Description = LocalAgency.DisplayName
              .GroupType = CalendarGroupType.LocalAgency
            End With
          End If

          ' The new day is not added to the collection yet; it is added after its first event is
          ' attached further down.
          SummaryDay = New SummaryDay With {.Date = _Date}
          SummaryDay.Group = G
        Else
          SummaryDay = _SummaryDay
        End If

        With _Results

          For Each _StaffEvent As StaffEvent In .Group

            If IsStateData Then
              ' The location ResourceDay is matched by resource type and agency name, not by ID.
              ' Two agencies with the same name on one day would share a resource day, or make
              ' SingleOrDefault throw.
              ResourceDay = SummaryDay.ResourceDays. _
                    Where(Function(_RD) Not _RD.Resource Is Nothing AndAlso
                      _RD.Resource.ResourceType = CalendarResourceType.Location AndAlso
                      _RD.Resource.Name = State.StateAgencyName). _
                    SingleOrDefault
            Else
              ResourceDay = SummaryDay.ResourceDays. _
                    Where(Function(_RD) Not _RD.Resource Is Nothing AndAlso
                      _RD.Resource.ResourceType = CalendarResourceType.Location AndAlso
                      _RD.Resource.Name = LocalAgency.LocalAgencyName). _
                    SingleOrDefault
            End If

            'Is there a Resource Day for this Location?
            If ResourceDay Is Nothing Then

              If IsStateData Then
                ResourceDay = New ResourceDay With {
                    .Description = State.StateAgencyName,
                    .Date = _Date
                   }
                ResourceDay.Resource = New CalendarResource With
                  {
                   .Name = State.StateAgencyName,
                   .ResourceType = CalendarResourceType.Location,
                   .AddToNodeList = False   'Location is not added to Resource Node list.
                  }
              Else
                ResourceDay = New ResourceDay With {
                    .Description = LocalAgency.LocalAgencyName,
                    .Date = _Date
                   }
                ResourceDay.Resource = New CalendarResource With
                  {
                   .Name = LocalAgency.LocalAgencyName,
                   .ResourceType = CalendarResourceType.Location,
                   .AddToNodeList = False   'Location is not added to Resource Node list.
                  }
              End If

              ' A resource day is created at most once per location per summary day; later events
              ' on that date reuse it.
              SummaryDay.ResourceDays.Add(ResourceDay)
            End If

            Me.AddStaffEventToResourceDay(ResourceDay, _StaffEvent)

            'Only add SummaryDay IF all of the following are true:
            '   There are appointments on the day
            '   It is a new/or unique Summary Day
            If _SummaryDay Is Nothing Then
              ' _SummaryDay is set right after the add, so the day is added only once. For
              ' example, three events on one date add the new day on the first event and reuse it
              ' for the other two.
              _SummaryDays.Add(SummaryDay)
              _SummaryDay = SummaryDay
            End If

          Next

        End With
      Next
    Else
      'Build the Summary Day for Nothing and then create
      'the Resource Days for each location returned
      Dim G As New CalendarGroup
      ' With no events, a single SummaryDay is added with this group but without setting its Date
      ' and with no resource days, so the location still shows as an empty entry.
      If IsStateData Then
        With G
          .ID = State.ID
          .Name = State.StateAgencyName
          .Description = State.StateAgencyName
          .GroupType = CalendarGroupType.StateAgency
        End With
      Else
        With G
          .ID = LocalAgency.ID
          .Name = LocalAgency.LocalAgencyName
          .Description = LocalAgency.DisplayName
          .GroupType = CalendarGroupType.LocalAgency
        End With
      End If
      SummaryDay = New SummaryDay
      SummaryDay.Group = G
      _SummaryDays.Add(SummaryDay)
    End If

  End Sub

  ''' <summary>
  ''' Each event becomes one Meeting on rd, carrying its training type, times, location text, owning
  ''' group, staff and asset resources, and vendor representative attendees.
  ''' </summary>
  Private Sub AddStaffEventToResourceDay(ByVal rd As IResourceDay, _
                           ByVal StaffEvent As StaffEvent)

    Dim Meeting As New Meeting
    With Meeting
      .ID = StaffEvent.ID
      .EventType = CalendarEventType.Meeting
      ' ctTrainingEventTypeID must have a value that matches exactly one configured training event
      ' type; otherwise Value or Single throws and the whole build stops.
      Dim _EventType = (From _TrainingEventType In Tormevo.Model.Configuration.Current.TrainingEventTypes Where _TrainingEventType.ID = StaffEvent.ctTrainingEventTypeID.Value).Single
      .EventSubType = New CalendarEventSubType With {
       .ID = _EventType.ID,
       .Name = _EventType.Name,
       .Description = _EventType.Name,
       .EventType = CalendarEventType.Meeting
      }
      .Subject = StaffEvent.Title
      .Description = StaffEvent.Description
      ' The date part comes from ScheduledDate and the time of day from ScheduledStartTime. For
      ' example, a start time of 9:30:00 gives that day at 09:30:00; any fraction of a second is
      ' dropped.
      .StartTime = New Date(StaffEvent.ScheduledDate.Year, StaffEvent.ScheduledDate.Month, _
        StaffEvent.ScheduledDate.Day, StaffEvent.ScheduledStartTime.Hours, StaffEvent.ScheduledStartTime.Minutes, _
        StaffEvent.ScheduledStartTime.Seconds)
      .EndTime = New Date(StaffEvent.ScheduledDate.Year, StaffEvent.ScheduledDate.Month, _
        StaffEvent.ScheduledDate.Day, StaffEvent.ScheduledEndTime.Hours, StaffEvent.ScheduledEndTime.Minutes, _
        StaffEvent.ScheduledEndTime.Seconds)
      .Capacity = StaffEvent.Capacity
      .OverbookingCapacity = StaffEvent.OverbookingCapacity

      If Not StaffEvent.StaffEventAssets Is Nothing AndAlso _
        StaffEvent.StaffEventAssets.Count > 0 Then
        'Display the Asset
        If StaffEvent.StaffEventAssets.Any(Function(_A As StaffEventAsset) _A.Asset.IsLocation) Then
          Dim Assets = (From _item In StaffEvent.StaffEventAssets
                       Where _item.Asset.IsLocation Select _item.Asset).FirstOrDefault
          .Location = Assets.Name

        Else : .Location = StaffEvent.LocationText
        End If
      Else : .Location = StaffEvent.LocationText
      End If

      ' The owning group follows the order clinic, then local agency, then state agency. An event
      ' with a clinic ID 7 and a local agency ID 3 gets group 7. If none of the three is set,
      ' StateAgencyID.Value throws.
      If StaffEvent.ClinicID.HasValue Then
        .Group = New CalendarGroup With {.ID = StaffEvent.ClinicID.Value}
      ElseIf StaffEvent.LocalAgencyID.HasValue Then
        .Group = New CalendarGroup With {.ID = StaffEvent.LocalAgencyID.Value}
      Else : .Group = New CalendarGroup With {.ID = StaffEvent.StateAgencyID.Value}
      End If

      .EventSubType = New CalendarEventSubType With {
       .ID = _EventType.ID,
       .Name = _EventType.Name,
       .Description = _EventType.Name,
       .EventType = CalendarEventType.Meeting
      }

      'meeting staffs get added as Meeting Resources
      If StaffEvent.StaffEventStaffs IsNot Nothing _
        AndAlso StaffEvent.StaffEventStaffs.Count > 0 Then
        ' Each assigned staff member becomes a Staff resource keyed by WICStaffID.
        For Each rsc As StaffEventStaff In StaffEvent.StaffEventStaffs
          .Resources.Add(
           New CalendarResource With {
            .ID = rsc.WICStaffID,
            .Name = rsc.WICStaff.Name,
            .Description = rsc.WICStaff.Name,
            .ResourceType = CalendarResourceType.Staff
           }
          )
        Next
      End If

      ' The event is loaded again by ID to read its vendor representatives, which costs one extra
      ' call for each event added to the calendar.
      Dim trainingEvent As StaffEvent = StaffEvent.GetTrainingEvent2(StaffEvent.ID)

      'vendor representatives get added as Meeting Attendees
      If trainingEvent.VendorRepresentatives IsNot Nothing _
        AndAlso trainingEvent.VendorRepresentatives.Count > 0 Then
        For Each attendee As Model.VendorRepresentative In trainingEvent.VendorRepresentatives
          .Attendees.Add(
           New CalendarContact With {
             .ID = attendee.ID,
             .LastName = attendee.LastName,
             .FirstName = attendee.FirstName,
             .AttendeeType = CalendarContactType.Participant
           }
          )
        Next
      End If

      'Add Asset Resources to Meeting
      If Not StaffEvent.StaffEventAssets Is Nothing AndAlso _
        StaffEvent.StaffEventAssets.Count > 0 Then
        ' Every asset is also added as a resource; location assets get the Location type and all
        ' others the Asset type, so a location asset appears both as the location text and as a
        ' resource.
        For Each ar As StaffEventAsset In StaffEvent.StaffEventAssets
          .Resources.Add(
            New CalendarResource With {
             .ID = ar.AssetID,
             .Name = ar.Asset.Name,
             .Description = ar.Asset.Name,
             .ResourceType = If(ar.Asset.IsLocation = True, CalendarResourceType.Location, CalendarResourceType.Asset)
            }
          )
        Next
      End If

    End With

    ' The meeting is added to the resource day that the caller found or created for this event's
    ' date and location.
    rd.ScheduledEvents.Add(Meeting)

  End Sub

End Class
