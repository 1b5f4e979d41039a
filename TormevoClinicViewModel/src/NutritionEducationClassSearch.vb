' Backs a search form for nutrition education class availability. It holds the chosen clinic,
' provider, topic, language, time preference, weekdays, date range, risk and overbooking flags,
' and special needs, then turns them into a NutritionEducationClassSearchCriteria. The constructor
' and OnClear fill the same defaults by writing fields directly, while the date setters validate
' at once and publish an error-summary update. SearchCommand runs OnSearch, which revalidates both
' dates, builds the criteria through PopulateCriteria and raises SearchClicked for a listener to
' run the query. SpecialNeed is a checkable item wrapping one configured special need.
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Framework


Public Class NutritionEducationClassSearch
    Inherits ViewModelBase
    ''' <summary>
    ''' Shared by every instance and built once, from whichever clinic is current when the class is
    ''' first used.
    ''' </summary>
    Private Shared m_ClinicVM As ClinicVM = New ClinicVM(Model.Clinic.Current)

#Region "Events"

    ''' <summary>
    ''' Carries the freshly built criteria and the search type; raised only from OnSearch after both
    ''' dates pass validation.
    ''' </summary>
    Public Event SearchClicked(ByVal Criteria As MasterCalendarSearchCriteria, ByVal SearchType As ClinicMasterCalendarSearchType)

#End Region

    Private m_LanguageSpoken As LanguageSpoken
    Private m_TimePreferences As New List(Of Model.TimePreference)
    Private m_PreferredTime As Model.TimePreference
    Private m_IsHighRisk As Boolean
    Private m_IsOverbooking As Boolean
    Private m_StartDate As DateTime?
    Private m_EndDate As DateTime?
    Private m_SpecialNeeds As IList(Of SpecialNeed)
    Private m_Criteria As NutritionEducationClassSearchCriteria

    Private m_Clinics As IList(Of ClinicVM)
    Private m_EducationTopics As IList(Of Model.NutritionEducationTopic)
    Private m_SelectedEducationTopic As Model.NutritionEducationTopic
    Private m_Providers As IList(Of AppointmentModule.WICStaff)
    Private m_SelectedProvider As AppointmentModule.WICStaff
    Private m_SelectedClinic As ClinicVM
    Private m_IsSunday As Boolean
    Private m_IsMonday As Boolean
    Private m_IsTuesday As Boolean
    Private m_IsWednesday As Boolean
    Private m_IsThursday As Boolean
    Private m_IsFriday As Boolean
    Private m_IsSaturday As Boolean
    ''' <summary>
    ''' Holds the ID of m_LanguageSpoken, but it is refreshed only when the LanguageSpoken getter
    ''' runs; PopulateCriteria reads that getter just before copying this value.
    ''' </summary>
    Private m_LanguageSpokenID As Int32?

    ''' <summary>
    ''' Each assignment validates the new value against EndDate before publishing
    ''' UpdateErrorSummary, so the summary already reflects any start/end conflict when it is told
    ''' to update.
    ''' </summary>
    Public Property StartDate() As DateTime?
        Get
            Return m_StartDate
        End Get
        Set(ByVal value As DateTime?)
            m_StartDate = value
            'Validate the Date Range
            Validate("StartDate")
            'AppointmentModuleViewModel
            EventAggregatorservice.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
            RaisePropertyChanged("StartDate")
        End Set
    End Property

    ''' <summary>
    ''' Follows the same order as StartDate: validate, publish the summary update, then notify.
    ''' </summary>
    Public Property EndDate() As DateTime?
        Get
            Return m_EndDate
        End Get
        Set(ByVal value As DateTime?)
            m_EndDate = value
            'Validate the Date Range
            Validate("EndDate")
            'AppointmentModuleViewModel
            EventAggregatorservice.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
            RaisePropertyChanged("EndDate")
        End Set
    End Property

    Public Property SelectedEducationTopic As Model.NutritionEducationTopic
        Get
            Return m_SelectedEducationTopic
        End Get
        Set(ByVal value As Model.NutritionEducationTopic)
            m_SelectedEducationTopic = value
            RaisePropertyChanged("SelectedEducationTopic")
        End Set
    End Property
    Public Property PreferredTime As Model.TimePreference
        Get
            Return m_PreferredTime
        End Get
        Set(ByVal value As Model.TimePreference)
            m_PreferredTime = value
            RaisePropertyChanged("PreferredTime")
        End Set
    End Property
    ''' <summary>
    ''' Filled in Initialize; assigning a new list here does not reset PreferredTime.
    ''' </summary>
    Public Property TimePreferences As List(Of Model.TimePreference)
        Get
            Return m_TimePreferences
        End Get
        Set(ByVal value As List(Of Model.TimePreference))
            m_TimePreferences = value
            RaisePropertyChanged("TimePreferences")
        End Set
    End Property


    Public ReadOnly Property Clinics As IList(Of ClinicVM)
        Get
            Return Me.m_Clinics
        End Get
    End Property

    ''' <summary>
    ''' PopulateCriteria replaces this with a new object on every call, so a listener keeping the
    ''' instance passed by SearchClicked is not changed by later searches.
    ''' </summary>
    Public Property Criteria As NutritionEducationClassSearchCriteria
        Get
            Return m_Criteria
        End Get
        Private Set(ByVal value As NutritionEducationClassSearchCriteria)
            m_Criteria = value
        End Set
    End Property

    ''' <summary>
    ''' Loaded on first read and cached for the life of this instance; OnClear does not reload it.
    ''' </summary>
    Public ReadOnly Property EducationTopics As IList(Of Model.NutritionEducationTopic)
        Get
            If (m_EducationTopics Is Nothing) Then
                m_EducationTopics = Model.AppointmentModule.GetNutritionEducationTopicsByClassType()
            End If
            Return m_EducationTopics
        End Get
    End Property

    Public ReadOnly Property Providers As IList(Of AppointmentModule.WICStaff)
        Get
            Return Me.m_Providers
        End Get
    End Property

    ''' <summary>
    ''' Reading this property has a side effect: it copies the current language's ID into
    ''' m_LanguageSpokenID, or sets it to Nothing when no language is chosen. The setter does not
    ''' touch the ID.
    ''' </summary>
    Public Property LanguageSpoken As LanguageSpoken
        Get

            If (m_LanguageSpoken IsNot Nothing) Then
                m_LanguageSpokenID = m_LanguageSpoken.ID
            Else
                m_LanguageSpokenID = Nothing
            End If
            Return Me.m_LanguageSpoken
        End Get
        Set(value As LanguageSpoken)
            Me.m_LanguageSpoken = value
            RaisePropertyChanged("LanguageSpoken")
        End Set
    End Property

    Public Property IsHighRisk As Boolean
        Get
            Return Me.m_IsHighRisk
        End Get
        Set(value As Boolean)
            Me.m_IsHighRisk = value
            Me.RaisePropertyChanged("IsHighRisk")
        End Set
    End Property

    Public Property IsOverbooking As Boolean
        Get
            Return Me.m_IsOverbooking
        End Get
        Set(value As Boolean)
            Me.m_IsOverbooking = value
            Me.RaisePropertyChanged("IsOverbooking")
        End Set
    End Property

    ''' <summary>
    ''' Built lazily by CombineSpecialNeeds with every item unchecked; the user's choices live on
    ''' the SpecialNeed objects themselves.
    ''' </summary>
    Public ReadOnly Property SpecialNeedList As IList(Of SpecialNeed)
        Get
            If (m_SpecialNeeds Is Nothing) Then
                CombineSpecialNeeds()
            End If
            Return Me.m_SpecialNeeds
        End Get
    End Property

    Public Property SelectedProvider As AppointmentModule.WICStaff
        Get
            Return Me.m_SelectedProvider
        End Get
        Set(value As AppointmentModule.WICStaff)
            Me.m_SelectedProvider = value
            Me.RaisePropertyChanged("SelectedProvider")
        End Set
    End Property

    Public Property RequiredSpecialNeedIDs As List(Of Integer?)

    ''' <summary>
    ''' A non-null clinic reloads Providers and clears SelectedProvider before the change is
    ''' announced; assigning Nothing keeps the previous provider list.
    ''' </summary>
    Public Property SelectedClinic As ClinicVM
        Get
            Return Me.m_SelectedClinic
        End Get
        Set(value As ClinicVM)
            Me.m_SelectedClinic = value
            If (value IsNot Nothing) Then
                LoadProviders(value.Clinic)
            End If
            Me.RaisePropertyChanged("SelectedClinic")
        End Set
    End Property


    ''' <summary>
    ''' The weekday setters raise no change notification; PopulateCriteria reads these flags
    ''' directly when building DaysOfWeek.
    ''' </summary>
    Public Property IsSunday As Boolean
        Get
            Return Me.m_IsSunday
        End Get
        Set(value As Boolean)
            Me.m_IsSunday = value
        End Set
    End Property
    Public Property IsTuesday As Boolean
        Get
            Return Me.m_IsTuesday
        End Get
        Set(value As Boolean)
            Me.m_IsTuesday = value
        End Set
    End Property
    Public Property IsWednesday As Boolean
        Get
            Return Me.m_IsWednesday
        End Get
        Set(value As Boolean)
            Me.m_IsWednesday = value
        End Set
    End Property
    Public Property IsThursday As Boolean
        Get
            Return Me.m_IsThursday
        End Get
        Set(value As Boolean)
            Me.m_IsThursday = value
        End Set
    End Property
    Public Property IsFriday As Boolean
        Get
            Return Me.m_IsFriday
        End Get
        Set(value As Boolean)
            Me.m_IsFriday = value
        End Set
    End Property
    Public Property IsSaturday As Boolean
        Get
            Return Me.m_IsSaturday
        End Get
        Set(value As Boolean)
            Me.m_IsSaturday = value
        End Set
    End Property

    Public Property IsMonday As Boolean
        Get
            Return Me.m_IsMonday
        End Get
        Set(value As Boolean)
            Me.m_IsMonday = value
        End Set
    End Property


    ''' <summary>
    ''' Read from the current clinic's configuration on every call, whichever clinic is selected;
    ''' LoadProviders uses it to decide whether providers are listed.
    ''' </summary>
    Public ReadOnly Property IsResourceBasedClinic As Boolean
        Get
            Return Model.ClinicConfiguration.Current.UsesResourceBasedTemplates
        End Get
    End Property
    Public ReadOnly Property LanguagesSpoken As IList(Of LanguageSpoken)
        Get
            Return ConfigurationVM.LanguagesSpoken
        End Get
    End Property

    Public Sub New()
        Me.Initialize()
    End Sub

    ''' <summary>
    ''' Sets the default search state. Most values go straight into fields, so no validation or
    ''' error-summary publish runs here; only LanguageSpoken goes through its setter, and it is
    ''' overwritten below.
    ''' </summary>
    Private Sub Initialize()
        Me.LanguageSpoken = Nothing
        ' Online, the list holds every clinic of the logged-in user that is not checked out;
        ' offline, it holds only the current clinic.
        Me.m_Clinics = (New List(Of ClinicVM)(Model.AppUser.LoggedInUser.Clinics.Where(Function(_C) (ProxyService.DisconnectedParameters.Online AndAlso Not _C.IsCheckedOut) OrElse (Not ProxyService.DisconnectedParameters.Online AndAlso _C.ID = Model.Clinic.Current.ID)).Select(Function(_C) New ClinicVM(_C))))
        ' Single needs exactly one clinic with the current clinic's ID in that list, or it throws;
        ' for example, online with the current clinic checked out, there is no match.
        Me.m_SelectedClinic = (Me.m_Clinics.Where(Function(_C) _C.ID = Model.Clinic.Current.ID).Single)
        LoadProviders(Me.m_SelectedClinic.Clinic)
        m_TimePreferences = New List(Of Model.TimePreference)
        m_TimePreferences.AddRange(Model.AppointmentModule.GetListOfTimePreference)
        ' The first time preference is the default, so GetListOfTimePreference must return at
        ' least one item or First throws.
        m_PreferredTime = m_TimePreferences.First
        ' Monday to Friday start selected; Saturday and Sunday keep their default False.
        m_IsMonday = True
        m_IsTuesday = True
        m_IsWednesday = True
        m_IsThursday = True
        m_IsFriday = True
        ' The default language is the one whose ID matches the clinic configuration's
        ' lkLanguageSpokenID; Single throws unless exactly one language has that ID.
        Me.m_LanguageSpoken = (ConfigurationVM.LanguagesSpoken.Where(Function(_L) _L.ID = Model.ClinicConfiguration.Current.lkLanguageSpokenID).Single)
        ' The default range starts today with the time part removed and ends at
        ' TormevoDate.AddMonths(1).
        m_StartDate = Model.TormevoDate.Today.Date
        m_EndDate = Model.TormevoDate.AddMonths(1)
    End Sub

#Region "Commands"

    ''' <summary>
    ''' Each read returns a new RelayCommand bound to OnSearch; ClearCommand does the same for
    ''' OnClear.
    ''' </summary>
    Public ReadOnly Property SearchCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property ClearCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property

#End Region
#Region "Methods"

    ''' <summary>
    ''' Both dates are validated here, not only in their setters, so each cross-check runs against
    ''' the other date's current value before IsValid is read.
    ''' </summary>
    Sub OnSearch(ByVal Param As Object)
        'Validate the Date Range
        Validate("StartDate")
        Validate("EndDate")
        If IsValid Then
            'AppointmentModuleViewModel
            IsValidationErrorSummaryVisible = False

            'Fetch the slots
            PopulateCriteria()
            ' Criteria now holds the object PopulateCriteria just built; the search type marks
            ' this as a class-availability search.
            RaiseEvent SearchClicked(Criteria, ClinicMasterCalendarSearchType.NutritionalEducationClassAvailability)
        Else
            ' No search runs, and Criteria keeps whatever the last successful search built.
            IsValidationErrorSummaryVisible = True
        End If
    End Sub


    ''' <summary>
    ''' Recomputes the errors for one date property. Its old errors are cleared first, and a missing
    ''' or Date.MinValue date gets a required error. The range is checked only when the other date
    ''' is also set, and equal start and end dates pass because the comparisons are strict.
    ''' </summary>
    Public Sub Validate(ByVal PropertyName As String)

        ClearValidationErrors(PropertyName)
        Select Case PropertyName

            Case "StartDate"

                If (Not m_StartDate.HasValue OrElse m_StartDate.Value <= Date.MinValue) Then
                    AddValidationError(PropertyName, StringTable.ValidationErrorMessages.DateRanges.StartRequired, MessageType.Erratum)

                ElseIf (EndDate.HasValue AndAlso m_EndDate.Value > Date.MinValue) Then
                    ' For example, start on the 10th and end on the 5th adds StartEndComparison to
                    ' StartDate. When the range is fine, any error still on EndDate from an
                    ' earlier check is cleared, because the conflict it reported is now resolved.
                    If (StartDate.Value > EndDate.Value) Then
                        AddValidationError(PropertyName, StringTable.ValidationErrorMessages.DateRanges.StartEndComparison, MessageType.Erratum)
                        RaisePropertyChanged(PropertyName)
                    
                    ElseIf HasError("EndDate")
                        ClearValidationErrors("EndDate")
                        RaisePropertyChanged("EndDate")
                    End If

                End If
            Case "EndDate"
                If (Not m_EndDate.HasValue OrElse m_EndDate.Value <= Date.MinValue) Then
                    AddValidationError(PropertyName, StringTable.ValidationErrorMessages.DateRanges.EndRequired, MessageType.Erratum)

                ElseIf (m_StartDate.HasValue AndAlso m_StartDate.Value > Date.MinValue) Then
                    ' Mirrors the StartDate case: with start on the 10th, moving the end from the
                    ' 5th to the 12th passes here and clears the error left on StartDate.
                    If (EndDate.Value < StartDate.Value) Then
                        AddValidationError(PropertyName, StringTable.ValidationErrorMessages.DateRanges.EndStartComparison, MessageType.Erratum)
                        RaisePropertyChanged(PropertyName)
                    
                    ElseIf HasError("StartDate")
                        ClearValidationErrors("StartDate")
                        RaisePropertyChanged("StartDate")
                    End If

                End If
                
        End Select

        ' Notification always fires at the end, so bound views refresh even when no error changed.
        RaisePropertyChanged(PropertyName)

    End Sub

    ''' <summary>
    ''' Builds a fresh criteria object from the current selections; an optional selection that is
    ''' Nothing leaves the matching criteria member unset.
    ''' </summary>
    Public Sub PopulateCriteria()
        Me.Criteria = New NutritionEducationClassSearchCriteria
        'Selected Education Topic
        If (Me.SelectedEducationTopic IsNot Nothing) Then
            Criteria.EducationTopicIDs = New List(Of Integer)
            Criteria.EducationTopicIDs.Add(Me.SelectedEducationTopic.ID)
        End If


        'Dates
        'Support null dates
        Criteria.StartDate = If(StartDate Is Nothing, Date.MinValue, StartDate.Value)

        ' A missing date becomes Date.MinValue; OnSearch calls this only after validation, where a
        ' missing date already fails.
        Criteria.EndDate = If(EndDate Is Nothing, Date.MinValue, EndDate.Value)

        If (Me.PreferredTime IsNot Nothing) Then
            Criteria.PreferredTime = Me.PreferredTime.TimeValue
        End If


        ' Days are added in Sunday-to-Saturday order. With the defaults this gives Monday through
        ' Friday, and with no day checked the list is empty.
        Dim preferedDays As New List(Of DayOfWeek)

        If (Me.IsSunday) Then
            preferedDays.Add(DayOfWeek.Sunday)
        End If

        If (Me.IsMonday) Then
            preferedDays.Add(DayOfWeek.Monday)
        End If
        If (Me.IsTuesday) Then
            preferedDays.Add(DayOfWeek.Tuesday)
        End If
        If (Me.IsWednesday) Then
            preferedDays.Add(DayOfWeek.Wednesday)
        End If
        If (Me.IsThursday) Then
            preferedDays.Add(DayOfWeek.Thursday)
        End If
        If (Me.IsFriday) Then
            preferedDays.Add(DayOfWeek.Friday)
        End If
        If (Me.IsSaturday) Then
            preferedDays.Add(DayOfWeek.Saturday)
        End If

        Me.Criteria.DaysOfWeek = preferedDays

        Criteria.HighRisk = Me.IsHighRisk
        Criteria.IncludeOverbookingSlots = Me.IsOverbooking

        ' The clinic and provider each become a one-element collection, with the name reused as
        ' the description.
        If (Me.SelectedClinic IsNot Nothing) Then
            Criteria.Groups = New ThreadSafeObservableCollection(Of CalendarGroup) _
                    ((New CalendarGroup() {New CalendarGroup With {.ID = Me.SelectedClinic.ID, .Name = Me.SelectedClinic.ClinicName, .Description = Me.SelectedClinic.ClinicName, .GroupType = CalendarGroupType.Clinic}}).ToList)
        End If

        If (Me.SelectedProvider IsNot Nothing) Then
            Criteria.Resources = New ThreadSafeObservableCollection(Of CalendarResource) _
                ((New CalendarResource() {New CalendarResource With {.ID = Me.SelectedProvider.ID, .Name = Me.SelectedProvider.FullName, .Description = Me.SelectedProvider.FullName, .ResourceType = CalendarResourceType.Staff}}).ToList)
        End If

        ' Reading LanguageSpoken here runs its getter, which refreshes m_LanguageSpokenID just
        ' before it is copied, so the ID matches the chosen language.
        If Me.LanguageSpoken IsNot Nothing Then
            Me.Criteria.LanguageSpokenID = m_LanguageSpokenID
        End If

        ' The topic also goes into AvailableEventSubTypes as a class event subtype, in addition to
        ' EducationTopicIDs set above.
        If (Me.SelectedEducationTopic IsNot Nothing) Then
            Criteria.AvailableEventSubTypes = New ThreadSafeObservableCollection(Of CalendarEventSubType) _
                ((New CalendarEventSubType() {New CalendarEventSubType With {.ID = Me.SelectedEducationTopic.ID, .Name = Me.SelectedEducationTopic.Subject,
                                                                     .Description = Me.SelectedEducationTopic.Description, .EventType = CalendarEventType.CalendarClass}}).ToList)
        End If
        ' Reading SpecialNeedList builds the list if needed. Only checked items contribute IDs,
        ' and with none checked, RequiredSpecialNeedIDs is left unset.
        If SpecialNeedList IsNot Nothing And SpecialNeedList.Count > 0
            Dim lstSpecialNeedLookupIDs = New List(Of Integer)
            lstSpecialNeedLookupIDs = (From _item As SpecialNeed In Me.SpecialNeedList
                                       Where _item.Checked
                                       Select _item.Id).ToList
            If lstSpecialNeedLookupIDs IsNot Nothing And lstSpecialNeedLookupIDs.Count > 0 Then
                Criteria.RequiredSpecialNeedIDs = lstSpecialNeedLookupIDs
            End If
        End If

    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Replaces m_SpecialNeeds with a new list made from the configured special needs, each
    ''' unchecked, so any earlier checks are lost.
    ''' </summary>
    Private Sub CombineSpecialNeeds()
        Dim lst As New List(Of SpecialNeed)
        lst = (From _I In Model.Configuration.Current.SpecialNeeds
               Select New SpecialNeed(_I.Name, _I.ID, False)).ToList
        m_SpecialNeeds = lst
        Exit Sub
    End Sub

    ''' <summary>
    ''' Clears the selected provider, then fills Providers with the clinic's WIC staff only for
    ''' resource-based configurations, or with an empty list otherwise; both property names are
    ''' notified together.
    ''' </summary>
    Private Sub LoadProviders(ByVal ClinicObj As Model.Clinic)

        If Me.m_SelectedProvider IsNot Nothing Then
            Me.m_SelectedProvider = Nothing
        End If

        If (Me.IsResourceBasedClinic) Then
            Me.m_Providers = New List(Of AppointmentModule.WICStaff)(ClinicObj.WICStaffs.Select(Function(_S) New AppointmentModule.WICStaff(_S)))
        Else
            Me.m_Providers = New List(Of AppointmentModule.WICStaff)
        End If

        Me.RaisePropertyChanged("Providers", "SelectedProvider")

    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Restores the constructor's defaults and also resets the high-risk, overbooking, topic and
    ''' special-need choices. Fields are written directly, so no date validation runs; one
    ''' RaisePropertyChanged call with no name ends it.
    ''' </summary>
    Private Sub OnClear(ByVal param As Object)

        Me.m_SelectedClinic = (Me.m_Clinics.Where(Function(_C) _C.ID = Model.Clinic.Current.ID).Single)
        LoadProviders(Me.m_SelectedClinic.Clinic)
        m_PreferredTime = m_TimePreferences.First
        m_IsSaturday = False
        m_IsSunday = False
        m_IsMonday = True
        m_IsTuesday = True
        m_IsWednesday = True
        m_IsThursday = True
        m_IsFriday = True
        m_IsHighRisk = False
        m_IsOverbooking = False
        m_SelectedEducationTopic = Nothing
        ' The old list instance is emptied before a new unchecked one replaces it, so a view still
        ' holding the old instance shows no items.
        m_SpecialNeeds.Clear()
        CombineSpecialNeeds()
        Me.m_LanguageSpoken = (ConfigurationVM.LanguagesSpoken.Where(Function(_L) _L.ID = Model.ClinicConfiguration.Current.lkLanguageSpokenID).Single)
        m_StartDate = Model.TormevoDate.Today.Date
        m_EndDate = Model.TormevoDate.AddMonths(1)
        RaisePropertyChanged()
    End Sub
#End Region

End Class

''' <summary>
''' One selectable special need; PopulateCriteria collects its Id when Checked is true.
''' </summary>
Public Class SpecialNeed
    Private m_Name As String
    Private m_Id As Integer
    Private m_IsChecked As Boolean
    Public Event IsCheckedChanged()
    Public Sub New(_Name As String, _Id As Integer, _IsChecked As Boolean)
        m_Name = _Name
        m_Id = _Id
        m_IsChecked = _IsChecked
        Exit Sub
    End Sub
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property
    Public Property Id() As Integer
        Get
            Return m_Id
        End Get
        Set(value As Integer)
            m_Id = value
        End Set
    End Property
    ''' <summary>
    ''' The setter raises IsCheckedChanged on every assignment, even when the value is unchanged.
    ''' </summary>
    Public Property [Checked]() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(value As Boolean)

            m_IsChecked = value
            RaiseEvent IsCheckedChanged()
        End Set
    End Property
End Class
