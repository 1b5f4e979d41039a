' Builds and applies calendar filters that narrow a day summary by event sub-type, event type and
' resource type. Each filter is a CalendarFilterCondition that is appended to FilterSources when
' it is initialized. GetFilteredData and UpdateFilteredData clone the incoming summary and run
' every condition in FilterSources over the clone in list order, with start and complete events
' and overridable hooks around the pass. Only the sub-type filter exists after construction. The
' other two are created the first time their property getter is read.
Imports Tormevo.Framework

Public MustInherit Class CalendarFilterBase
    Inherits CalendarCriteriaBase

#Region " Properties "

    ''' <summary>
    ''' Backing fields start as Nothing; the getters below fill them by calling the matching
    ''' Initialize method, which also registers the new condition in FilterSources.
    ''' </summary>
    Private m_FilterByResourceType As CalendarFilterCondition(Of CalendarResourceType)
    Private m_FilterByEventType As CalendarFilterCondition(Of CalendarEventType)
    Private m_FilterByAvailableTimeSlotEventSubType As CalendarFilterCondition(Of CalendarEventSubType)
    ''' <summary>
    ''' Field initializers run before the constructor body, so this list already exists when
    ''' InitializeFilters adds to it.
    ''' </summary>
    Private m_FilterSources As IList(Of ICalendarFilterCondition) = New List(Of ICalendarFilterCondition)()
    ''' <summary>
    ''' Per-instance lock object, so concurrent GetFilteredData calls on one filter object run one
    ''' at a time.
    ''' </summary>
    Private m_lock As Object = New Object()

    ''' <summary>
    ''' Only the filters created through InitializeFilters exist right after construction; the
    ''' event-type and resource-type filters join FilterSources later, on first property read.
    ''' </summary>
    Public Sub New()
        'Do not add Initialize Filters Here unless the intended filter initialized is always intended to be listed in the FilterSources property.
        'To add a filter to the ViewModel, always add it to the FilterSources list.
        InitializeFilters()
    End Sub

    Public Overridable Property FilterByEventType As CalendarFilterCondition(Of CalendarEventType)
        Get
            If m_FilterByEventType Is Nothing Then
                InitializeFilterByEventType()
            End If
            Return m_FilterByEventType
        End Get

        Set(value As CalendarFilterCondition(Of CalendarEventType))
            m_FilterByEventType = value
            RaisePropertyChanged("FilterByEventType")
        End Set
    End Property

    Public Overridable Property FilterByAvailableTimeSlotEventSubType As CalendarFilterCondition(Of CalendarEventSubType)
        Get
            If m_FilterByAvailableTimeSlotEventSubType Is Nothing Then
                InitializeFilterByAvailableTimeSlotSubType()
            End If
            Return m_FilterByAvailableTimeSlotEventSubType
        End Get

        Set(value As CalendarFilterCondition(Of CalendarEventSubType))
            m_FilterByAvailableTimeSlotEventSubType = value
            RaisePropertyChanged("FilterByAvailableTimeSlotEventSubType")
        End Set
    End Property

    Public Overridable Property FilterByResourceType As CalendarFilterCondition(Of CalendarResourceType)
        Get
            If m_FilterByResourceType Is Nothing Then
                InitializeFilterByResourceType()
            End If
            Return m_FilterByResourceType
        End Get

        Set(value As CalendarFilterCondition(Of CalendarResourceType))
            m_FilterByResourceType = value
            RaisePropertyChanged("FilterByResourceType")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Replacing the list raises no PropertyChanged, and conditions registered earlier stay in the
    ''' old list, so later passes run only what the new list holds.
    ''' </summary>
    Public Overridable Property FilterSources As IList(Of ICalendarFilterCondition)
        Get
            Return m_FilterSources
        End Get
        Set(value As IList(Of ICalendarFilterCondition))
            m_FilterSources = value
        End Set
    End Property

#Region "Filter Events"

    ''' <summary>
    ''' The summary parameters are ByRef, so a handler that assigns a different summary replaces the
    ''' one the raising method goes on to filter and return.
    ''' </summary>
    Public Event FilterRefrefeshing(ByRef CalendarSummary As SummaryDaySummary)
    Public Event FilterUpdateStarted(ByRef CalendarSummary As SummaryDaySummary)
    Public Event FilterUpdateApplyValues(ByRef CalendarFilterBase As CalendarFilterBase)
    Public Event FilterUpdateComplete(ByRef CalendarSummary As SummaryDaySummary)

    ''' <summary>
    ''' Ignores Value and re-raises FilterUpdateApplyValues with this object. Only the sub-type
    ''' filter is wired to this handler.
    ''' </summary>
    Protected Overridable Sub OnFilterContextChanged(Value As Object)
        RaiseEvent FilterUpdateApplyValues(Me)
    End Sub

    'Want this even to fire before a nested update.
    Public Overridable Sub OnFilterUpdateStarted(ByRef CalendarSummary As SummaryDaySummary)

    End Sub

    Public Overridable Sub OnFilterUpdateComplete(ByRef CalendarSummary As SummaryDaySummary)

    End Sub

#End Region

#Region "Initialize Filters"

    Protected Overridable Sub InitializeFilters()
        InitializeFilterByAvailableTimeSlotSubType()
    End Sub

    ''' <summary>
    ''' Each call creates a fresh condition and appends it to FilterSources; conditions appended by
    ''' earlier calls stay in the list.
    ''' </summary>
    Public Sub InitializeFilterByAvailableTimeSlotSubType()

        FilterByAvailableTimeSlotEventSubType = New CalendarFilterCondition(Of CalendarEventSubType)()
        ' Offers one entry per distinct sub-type among the summary's own TimeSlots, labelled with
        ' its Name, using a CalendarEventSubType instance as the equality comparer.
        FilterByAvailableTimeSlotEventSubType.ListFilter = Function(InputSummaryDay As SummaryDaySummary) As IDictionary(Of CalendarEventSubType, String)
                                                               Dim ReturnListFilter As IDictionary(Of CalendarEventSubType, String) = New Dictionary(Of CalendarEventSubType, String)
                                                               For Each Item In (InputSummaryDay.TimeSlots.Select(Function(d) d.EventSubType).Distinct(New CalendarEventSubType))
                                                                   ReturnListFilter.Add(New KeyValuePair(Of CalendarEventSubType, String)(Item, Item.Name))
                                                               Next
                                                               Return ReturnListFilter
                                                           End Function

        ' Keeps only the time slots whose sub-type is in Params; with an empty Params every
        ' resource day ends with no time slots.
        FilterByAvailableTimeSlotEventSubType.Condition = Function(ByVal InputSumaryDay As SummaryDaySummary, ByVal Params As IEnumerable(Of CalendarEventSubType)) As SummaryDaySummary
                                                              ' Each resource day's TimeSlots is replaced in
                                                              ' parallel, so the lambda must touch nothing but its
                                                              ' own day d.
                                                              InputSumaryDay.ResourceDaysWithAllChildren.AsParallel().ForAll(Sub(d)

                                                                                                                                 d.TimeSlots = d.TimeSlots.Where(Function(e) Params.Contains(e.EventSubType)).ToList()

                                                                                                                             End Sub)


                                                              Return InputSumaryDay
                                                          End Function
        FilterSources.Add(FilterByAvailableTimeSlotEventSubType)
        ' Removing before adding keeps this object subscribed at most once to the condition's
        ' FilterContextChanged.
        RemoveHandler FilterByAvailableTimeSlotEventSubType.FilterContextChanged, AddressOf OnFilterContextChanged
        AddHandler FilterByAvailableTimeSlotEventSubType.FilterContextChanged, AddressOf OnFilterContextChanged
    End Sub

    Public Sub InitializeFilterByResourceType()
        FilterByResourceType = New CalendarFilterCondition(Of CalendarResourceType)()

        ' Removes the resource days whose resource type is not in the selected list. For example,
        ' selected types {A} against days of types A, B and B clears both B days.
        FilterByResourceType.Condition = Function(ByVal InputSumaryDay As SummaryDaySummary, ByVal PramList As IEnumerable(Of CalendarResourceType)) As SummaryDaySummary
                                             ' The parameter is copied to a local before the inner
                                             ' lambda captures it. ToList is then rebuilt for
                                             ' every resource day checked.
                                             Dim _PramList = PramList
                                             Call InputSumaryDay.ClearResources(InputSumaryDay.ResourceDaysWithAllChildren.Where(Function(d) Not _PramList.ToList().Contains(d.Resource.ResourceType)).ToList)

                                             Return InputSumaryDay
                                         End Function
        FilterSources.Add(FilterByResourceType)
    End Sub

    Public Sub InitializeFilterByEventType()
        FilterByEventType = New CalendarFilterCondition(Of CalendarEventType)()
        FilterByEventType.ListFilter = Function(InputSummaryDay As SummaryDaySummary) As IDictionary(Of CalendarEventType, String)
                                           Dim ReturnListFilter As IDictionary(Of CalendarEventType, String) = New Dictionary(Of CalendarEventType, String)
                                           ' Unlike the sub-type list, this one looks at time
                                           ' slots across all resource days and groups them by the
                                           ' parent EventType of each slot's sub-type.
                                           For Each Item In (InputSummaryDay.ResourceDaysWithAllChildren.SelectMany(Function(d) d.TimeSlots).Select(Function(e) e.EventSubType.EventType).Distinct)
                                               ' The label is the event type's attached text, e.g. "Staff Event" for Meeting.
                                               ReturnListFilter.Add(New KeyValuePair(Of CalendarEventType, String)(Item, Item.StringValue))
                                           Next
                                           Return ReturnListFilter
                                       End Function

        ' A slot survives only when its sub-type's EventType is in Params, so selecting one event
        ' type keeps every sub-type under it.
        FilterByEventType.Condition = Function(ByVal InputSumaryDay As SummaryDaySummary, ByVal Params As IEnumerable(Of CalendarEventType)) As SummaryDaySummary
                                          InputSumaryDay.ResourceDaysWithAllChildren.AsParallel().ForAll(Sub(d)

                                                                                                             d.TimeSlots = d.TimeSlots.Where(Function(e) Params.Contains(e.EventSubType.EventType)).ToList()

                                                                                                         End Sub)


                                          Return InputSumaryDay
                                      End Function

        FilterSources.Add(FilterByEventType)
    End Sub

#End Region

#Region "FilterMethods"

    ''' <summary>
    ''' A Nothing or empty source comes back unchanged, with no events raised and no filters run.
    ''' </summary>
    Public Overridable Function GetFilteredData(ByVal RawSource As SummaryDaySummary) As SummaryDaySummary
        SyncLock m_lock
            If RawSource IsNot Nothing AndAlso RawSource.Count > 0 Then 'Preform filtering
                ' The conditions work on the value Clone returns rather than on RawSource itself.
                Dim FilteredData As SummaryDaySummary = RawSource.Clone()

                ' Order: refreshing event, started event, started hook, every condition's Refresh
                ' in FilterSources order, complete hook, complete event, then a change notice for
                ' the sub-type filter.
                RaiseFilterRefrefeshing(FilteredData)

                RaiseFilterStarted(FilteredData)
                OnFilterUpdateStarted(FilteredData)


                ' Later conditions see the output of earlier ones, so list order decides which
                ' filter narrows the data first.
                For Each FilterCase In FilterSources
                    FilterCase.Refresh(FilteredData)
                Next

                OnFilterUpdateComplete(FilteredData)
                RaiseFilterComplete(FilteredData)
                RaisePropertyChanged("FilterByAvailableTimeSlotEventSubType")

                Return FilteredData
            End If
        End SyncLock

        Return RawSource 'No filters to apply
    End Function

    ''' <summary>
    ''' Unlike GetFilteredData, this takes no lock, raises no refreshing event and calls Update
    ''' rather than Refresh. RawSource must not be Nothing because Clone is called on it directly.
    ''' </summary>
    Public Function UpdateFilteredData(ByVal RawSource As SummaryDaySummary) As SummaryDaySummary
        Dim FilteredData As SummaryDaySummary = RawSource.Clone()
        RaiseFilterStarted(FilteredData)
        OnFilterUpdateStarted(FilteredData)
        For Each FilterCase In FilterSources
            FilterCase.Update(FilteredData)
        Next
        OnFilterUpdateComplete(FilteredData)
        RaiseFilterComplete(FilteredData)
        ' The change notification here carries no property name.
        RaisePropertyChanged()
        Return FilteredData
    End Function


#End Region

#Region "Filter Event Raisers"

    ''' <summary>
    ''' The ByRef parameter carries any reassignment made by a handler back to the caller's
    ''' variable.
    ''' </summary>
    Protected Sub RaiseFilterRefrefeshing(ByRef CalendarSummary As SummaryDaySummary)
        RaiseEvent FilterRefrefeshing(CalendarSummary)
    End Sub

    Protected Sub RaiseFilterStarted(ByRef CalendarSummary As SummaryDaySummary)
        RaiseEvent FilterUpdateStarted(CalendarSummary)
    End Sub
    ''' <summary>
    ''' Overridable, so a derived class can add work around the completion event or suppress it.
    ''' </summary>
    Protected Overridable Sub RaiseFilterComplete(ByRef CalendarSummary As SummaryDaySummary)
        RaiseEvent FilterUpdateComplete(CalendarSummary)
    End Sub

#End Region

End Class
