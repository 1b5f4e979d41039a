' Holds the filter state for searching scheduled vendor training events and turns it into search
' criteria for a calendar. The constructor fills in a default date range, the local agencies
' available to the logged-in user and the configured training types. The view binds to these
' values and to the two commands. Editing either date re-runs the end-before-start check on
' EndDate, and a search only goes ahead while no validation error is held. On search,
' PopulateCriteria builds a new criteria object, which SearchClicked raises together with the
' search type to whoever handles it.
Imports Tormevo.Framework
Imports Tormevo.Framework.Logging
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Services.Framework
Imports System.Windows.Input

Public Class VendorTrainingEventSearch
   Inherits ViewModelBase

#Region "Constructor"
   Public Sub New()
      Initialize()
   End Sub
#End Region

#Region "Properties"
   ''' <summary>
   ''' Raised only by OnSearch, after validation passes, with the criteria just built and the
   ''' ScheduledVendorTrainingEventSearch type.
   ''' </summary>
   Public Event SearchClicked(Criteria As MasterCalendarSearchCriteria, SearchType As VendorTrainingMasterCalendarSearchType)

   Private m_StartDate As Date?
   Private m_EndDate As Date?

   Private m_Criteria As ScheduledVendorTrainingEventSearchCriteria
   Public Property Criteria() As ScheduledVendorTrainingEventSearchCriteria
      Get
         Return m_Criteria
      End Get
      Private Set(value As ScheduledVendorTrainingEventSearchCriteria)
         m_Criteria = value
      End Set
   End Property

   Public Property StartDate() As Date?
      Get
         Return m_StartDate
      End Get
      Set(ByVal value As Date?)
         m_StartDate = value
         ' Re-assigning the end date through its own setter repeats the range check against the
         ' new start. Moving the start past an unchanged end puts the error on EndDate, and moving
         ' it back clears the error.
         EndDate = m_EndDate
         RaisePropertyChanged("StartDate")
      End Set
   End Property

   Public Property EndDate() As Date?
      Get
         Return m_EndDate
      End Get
      Set(ByVal value As Date?)
         ' Errors for EndDate are cleared first so each assignment judges the range afresh. For
         ' example, a start one day after the end adds one error, while a start equal to the end
         ' leaves none because the comparison is strictly greater-than.
         ClearValidationErrors("EndDate")
         m_EndDate = value
         ' The comparison happens only when both dates have a value, so a missing start or end
         ' never yields a range error.
         If m_StartDate.HasValue AndAlso m_EndDate.HasValue AndAlso m_StartDate.Value > m_EndDate.Value Then
            AddValidationError("EndDate", StringTable.ValidationErrorMessages.DateRanges.EndStartComparison, MessageType.Erratum)
         End If
         ' The UpdateErrorSummary event is published with True only while the view model is
         ' invalid; becoming valid publishes nothing here.
         If Not IsValid Then EventAggregatorService.EventService.GetEvent(Of CalendarViewModelBase(Of VendorCalendarTaskContext).UpdateErrorSummary).Publish(True)
         RaisePropertyChanged("EndDate")
      End Set
   End Property

   Private m_TrainingTypes As IEnumerable(Of Model.CalendarEventSubType)
   Public ReadOnly Property TrainingTypes() As IEnumerable(Of Model.CalendarEventSubType)
      Get
         Return m_TrainingTypes
      End Get
   End Property

   Private m_SelectedTrainingType As CalendarEventSubType
   Public Property SelectedTrainingType() As CalendarEventSubType
      Get
         Return m_SelectedTrainingType
      End Get
      Set(value As CalendarEventSubType)
         m_SelectedTrainingType = value
         RaisePropertyChanged("SelectedTrainingType")
      End Set
   End Property

   Private m_LocalAgencies As List(Of ViewModel.LocalAgencyVM)
   Public Property LocalAgencies() As List(Of ViewModel.LocalAgencyVM)
      Get
         Return m_LocalAgencies
      End Get
      Set(value As List(Of ViewModel.LocalAgencyVM))
         m_LocalAgencies = value
         RaisePropertyChanged("LocalAgencies")
      End Set
   End Property

   Private m_SelectedLocalAgency As LocalAgencyVM
   Public Property SelectedLocalAgency() As LocalAgencyVM
      Get
         Return m_SelectedLocalAgency
      End Get
      Set(value As LocalAgencyVM)
         m_SelectedLocalAgency = value
         RaisePropertyChanged("SelectedLocalAgency")
      End Set
   End Property

   ''' <summary>
   ''' Each read builds a new RelayCommand wrapping OnSearch, so two reads return distinct command
   ''' objects.
   ''' </summary>
   Public ReadOnly Property SearchCommand() As ICommand
      Get
         Dim wrapAction As Action(Of Object) = AddressOf OnSearch
         Return New RelayCommand(wrapAction)
      End Get
   End Property

   Public ReadOnly Property ClearCommand As ICommand
      Get
         Dim wrapAction As Action(Of Object) = AddressOf OnClear
         Dim retCommand As New RelayCommand(wrapAction)
         Return retCommand
      End Get
   End Property

#End Region

#Region "Methods"

   Private Sub Initialize()
      ' Default range: start is today, and the end comes from TormevoDate.AddMonths(1).
      m_StartDate = TormevoDate.Today.Date
      ' Fields are set directly here, so construction raises no PropertyChanged and runs no date
      ' validation.
      m_EndDate = TormevoDate.AddMonths(1)

      ' The first argument tells the lookup whether the user has ClinicAdmin access, and each
      ' returned agency is wrapped in a LocalAgencyVM.
      m_LocalAgencies = AppUser.LoggedInUser.GetVendorAvailableLocalAgencies(SecurityManager.HasAccess(SecurityResource.enumSecurityResource.ClinicAdmin, True), True).Select(Function(la) New LocalAgencyVM(la)).ToList
      ' Configured training event types are wrapped in the lookup view model and then reduced to
      ' CalendarEventSubType entries holding only ID and Name.
      m_TrainingTypes = ConvertVendorTrainingEventTypesToCalendarEventSubType(Model.Configuration.Current.TrainingEventTypes.Select(Function(_Item As Model.Lookup.TrainingEventType) New Clinic.ViewModel.Lookup.TrainingEventType(_Item)).ToList)
   End Sub

   Private Sub OnSearch(Param As Object)
      ' An invalid state, such as an end before the start, ends the search silently without
      ' building criteria or raising SearchClicked.
      If Not IsValid Then Return
      PopulateCriteria()
      RaiseEvent SearchClicked(Criteria, VendorTrainingMasterCalendarSearchType.ScheduledVendorTrainingEventSearch)
   End Sub

   Private Sub PopulateCriteria()
      ' A fresh criteria object is made on each search, so criteria already handed to a handler
      ' are not changed by later searches.
      Criteria = New ScheduledVendorTrainingEventSearchCriteria
      ' A cleared date is sent as Date.MinValue rather than left empty.
      Criteria.StartDate = If(StartDate.HasValue, StartDate.Value, Date.MinValue)
      Criteria.EndDate = If(EndDate.HasValue, EndDate.Value, Date.MinValue)
      ' At most one sub type is added; with no selection, nothing is added to the sub-type list
      ' here.
      If SelectedTrainingType IsNot Nothing Then Criteria.ScheduledEventSubTypes.Add(SelectedTrainingType)
      If Criteria.Groups Is Nothing Then Criteria.Groups = New Framework.ThreadSafeObservableCollection(Of CalendarGroup)
      ' Exactly one group is added. It is the user's selected state agency when no local agency is
      ' chosen, and the chosen local agency otherwise.
      If SelectedLocalAgency Is Nothing Then
         Criteria.Groups.Add(New CalendarGroup With {.ID = AppUser.SelectedStateAgency.ID,
                                                     .Name = AppUser.SelectedStateAgency.StateAgencyName,
                                                     .Description = AppUser.SelectedStateAgency.StateAgencyName,
                                                     .GroupType = CalendarGroupType.StateAgency})
      Else
         Criteria.Groups.Add(New CalendarGroup With {.ID = SelectedLocalAgency.ID,
                                                     .Name = SelectedLocalAgency.DisplayName,
                                                     .Description = SelectedLocalAgency.DisplayName,
                                                     .GroupType = CalendarGroupType.LocalAgency})
      End If
   End Sub


   Private Function ConvertVendorTrainingEventTypesToCalendarEventSubType(_InputList As List(Of Tormevo.Clinic.ViewModel.Lookup.TrainingEventType)) As IList(Of CalendarEventSubType)
      Dim returnList As List(Of CalendarEventSubType) = New List(Of CalendarEventSubType)
      ' An empty input returns the new empty list; otherwise each item maps to a sub type carrying
      ' its ID and Name.
      If Not _InputList.Count = 0 Then
         returnList = _InputList.Select(Function(_Item As Tormevo.Clinic.ViewModel.Lookup.TrainingEventType)
                                           Return New CalendarEventSubType With {.ID = _Item.ID,
                                                                                    .Name = _Item.Name}
                                        End Function).ToList
      End If

      Return returnList
   End Function

   Private Sub OnClear(ByVal param As Object)
      ' Clearing StartDate still runs the EndDate setter with the old end. Setting EndDate to
      ' Nothing next clears any range error, leaving no validation errors.
      StartDate = Nothing
      EndDate = Nothing
      SelectedLocalAgency = Nothing
      SelectedTrainingType = Nothing
   End Sub

#End Region
End Class
