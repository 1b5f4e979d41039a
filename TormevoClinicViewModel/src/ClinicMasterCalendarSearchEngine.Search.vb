' Runs one clinic calendar search and builds its results into a single SummaryDaySummary model.
' Search stores the criteria, then picks a case by CalendarSearchType. The mixed-content cases
' split the requested date range around today. The part before today goes to the past loaders
' (LoadPastAppointments, LoadPastNutritionEducationClassesByLocation and
' StaffEventSearchWithAppointments), and the part from today on goes to the AppointmentModule
' scheduled searches, with the fetches run together through StartAsynchronousTasksAndWait. Lists
' of the same kind are merged and then passed one after another to BuildCalendarData, each call
' receiving the model the previous call returned. The availability and single-search cases instead
' convert the criteria, build the model from one result list and publish a status message, and
' every path ends by adding holidays and clinic hours, with any exception logged.
Imports System.Windows.Threading
Imports Tormevo.Clinic.ViewModel.Contracts
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.ScreenNavigation.Contracts
Imports Tormevo.Model
Imports SM = Tormevo.Framework.ServiceModel
Imports PL = Tormevo.Clinic.ViewModel.Utility
Imports Tormevo.Framework.Security
Imports Tormevo.Logging
Imports Tormevo.Logging.Logs

Partial Public Class ClinicMasterCalendarSearchEngine
    Inherits MasterCalendarSearchEngine

    ''' <summary>
    ''' Returns the model that the chosen case built, after holidays and hours of operation are
    ''' added. Four cases cast Criteria to a specific criteria subclass, so the object passed in
    ''' must match the current CalendarSearchType. If anything inside the Try throws, the caller
    ''' gets no model.
    ''' </summary>
    Public Overrides Function Search(ByVal Criteria As CalendarSearchCriteriaBase) As SummaryDaySummary
        Try
            ' Stored before the Select because every date test and every derived criteria below
            ' reads the range and groups back through Me.CalendarSearchCriteria, not through the
            ' parameter.
            Me.CalendarSearchCriteria = Criteria

            ' Stays Nothing until a BuildCalendarData call assigns it. Within a case, each later
            ' call is handed the model returned by the call before it, so it can add to what the
            ' earlier calls built.
            Dim model As SummaryDaySummary = Nothing
            ' Only the four single-search cases at the end set and publish this. The mixed-content
            ' cases leave it Nothing and publish no status message.
            Dim searchEvent As StatusMessageEventArgs = Nothing
            ' Reset before any case runs, so every search starts this counter at zero whatever
            ' search type is chosen.
            m_FamilyEventCounter = 0
            ' A CalendarSearchType that matches no case skips straight to the holiday and hours
            ' steps with model still Nothing.
            Select Case Me.CalendarSearchType
                Case ClinicMasterCalendarSearchType.DefaultAppointment

                    ' The default appointment view combines default appointment days from today
                    ' onward with past appointments from before today. These two criteria objects
                    ' carry those two windows when the range straddles today.
                    Dim APPSerachCriteriaBase As New AppointmentSearchCriteriaBase()
                    Dim pastAPPSearchCrietria As New PastAppointmentSearchCriteria()

                    ' Both start as empty lists rather than Nothing, so a branch that never
                    ' assigns one leaves an empty list that the Count checks below skip.
                    Dim arrayResult As New List(Of Model.Appointment)
                    Dim defaultAppList As New List(Of MasterCalendarDay)
                    'If Me.CalendarSearchCriteria.StartDate = Today can get both both queries starDate > today or startDate= today 
                    If Me.CalendarSearchCriteria.StartDate = TormevoDate.Today.Date OrElse (Me.CalendarSearchCriteria.StartDate > TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate > TormevoDate.Today.Date) Then
                        ' This branch runs when the range starts today, or when it starts and ends
                        ' after today. The whole range then goes to GetDefaultAppointmentData and
                        ' no past load is made. A range that starts after today but ends today or
                        ' earlier matches none of the three branches, so both lists stay empty.
                        defaultAppList = AppointmentModule.GetDefaultAppointmentData(GetCommonClinicSearchCriteria(Me.CalendarSearchCriteria))
                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Not Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then
                        ' This branch runs when the range starts before today and ends today or
                        ' later, and it splits the range in two. For example, a range from the
                        ' 10th to the 20th viewed on the 15th sends the 10th through
                        ' TormevoDate.AddDays(-1) to the past load and the 15th to the 20th to the
                        ' default search.
                        pastAPPSearchCrietria.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastAPPSearchCrietria.EndDate = TormevoDate.AddDays(-1)
                        ' Reading Groups(0) requires at least one group in the criteria. An empty
                        ' group list throws here, and the exception ends up in the Catch at the
                        ' bottom.
                        pastAPPSearchCrietria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        ' Only the past load is filtered by the status IDs held in this field. The
                        ' default appointment search for today onward gets no status filter.
                        pastAPPSearchCrietria.AppointmentStatusIDs = Me.m_PastAppointmentSearchCriteriaAppointmentStatusIDs
                        ' The current window starts at today, where the past window's end leaves
                        ' off, so no single day is fetched by both loads.
                        APPSerachCriteriaBase.StartDate = TormevoDate.Today.Date
                        APPSerachCriteriaBase.EndDate = Me.CalendarSearchCriteria.EndDate
                        APPSerachCriteriaBase.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        ' The two fetches write to separate variables, and the code below reads
                        ' both right after this call. Every action must therefore have finished by
                        ' the time the call returns.
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        defaultAppList = AppointmentModule.GetDefaultAppointmentData(GetCommonClinicSearchCriteria(APPSerachCriteriaBase))
                                                                    End Sub,
                                                                    Sub()
                                                                        arrayResult = LoadPastAppointments(pastAPPSearchCrietria)
                                                                    End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then
                        ' for past dates
                        pastAPPSearchCrietria.StartDate = Me.CalendarSearchCriteria.StartDate
                        ' When the whole range lies before today, a single past load covers it. It
                        ' is called directly on this thread because there is nothing to run
                        ' alongside it.
                        pastAPPSearchCrietria.EndDate = Me.CalendarSearchCriteria.EndDate
                        pastAPPSearchCrietria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        pastAPPSearchCrietria.AppointmentStatusIDs = Me.m_PastAppointmentSearchCriteriaAppointmentStatusIDs
                        arrayResult = LoadPastAppointments(pastAPPSearchCrietria)
                    End If

                    ' Default days are built first and past appointments second. In the past-only
                    ' branch defaultAppList is empty, so the past call is the first one and
                    ' receives Nothing as its model.
                    If defaultAppList IsNot Nothing AndAlso defaultAppList.Count > 0 Then
                        model = BuildCalendarData(defaultAppList, model)
                    End If
                    If arrayResult IsNot Nothing AndAlso arrayResult.Count > 0 Then
                        model = BuildCalendarData(arrayResult, model)
                    End If

                ' This view combines appointments with nutrition education classes, and each kind
                ' is split into a past part and a current part in the same way as the default
                ' view.
                Case ClinicMasterCalendarSearchType.AppointmentAndNutritionEducationClass

                    ' This is built from the full requested range, and no branch of this view
                    ' narrows it. When the range starts before today and ends today or later,
                    ' the scheduled searches use commonSearchCriteriaNuttritionEducationClass
                    ' (today to the end date) instead, so they do not repeat the past loads.
                    Dim commonSearchCriteria As StandardClinicSearchCriteria = GetCommonClinicSearchCriteria(Me.CalendarSearchCriteria)
                    ' In the first branch this holds scheduled appointments from
                    ' ScheduledAppointmentSearch. In the other two branches it holds past
                    ' appointments. Either way it reaches the same BuildCalendarData call below.
                    Dim aptArray As New List(Of Model.Appointment)
                    Dim pastAppointmentCriteria As New PastAppointmentSearchCriteria
                    Dim pastNutritionCriteria As New PastNutritionEducationClassSearchCriteria
                    Dim nutritionClassArray As New List(Of NutritionEducationClass)
                    Dim scheduledAppointments As New List(Of MasterCalendarDay)
                    ' This object is filled only in the second and third branches. In the first
                    ' branch it stays empty and is not used.
                    Dim commonSearchCriteriaNuttritionEducationClass As New AppointmentSearchCriteriaBase
                    Dim commonResoult As New List(Of NutritionEducationClass)
                    'If Me.CalendarSearchCriteria.StartDate = Today can get both both queries starDate > today or startDate= today 
                    If Me.CalendarSearchCriteria.StartDate = TormevoDate.Today.Date OrElse (Me.CalendarSearchCriteria.StartDate > TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate > TormevoDate.Today.Date) Then
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        ' This branch uses ScheduledAppointmentSearch rather
                                                                        ' than GetDefaultAppointmentData, so
                                                                        ' scheduledAppointments stays empty here. The
                                                                        ' classes go straight into commonResoult.
                                                                        aptArray = AppointmentModule.ScheduledAppointmentSearch(commonSearchCriteria)
                                                                    End Sub,
                                                                    Sub()
                                                                        commonResoult = AppointmentModule.ScheduledNutritionEducationClassSearch(commonSearchCriteria)
                                                                    End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Not Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then
                        ' In the split branch four fetches run together. Default days and
                        ' scheduled classes cover today to the end date, while past classes and
                        ' past appointments cover the start date up to TormevoDate.AddDays(-1).
                        pastAppointmentCriteria.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastAppointmentCriteria.EndDate = TormevoDate.AddDays(-1)
                        pastAppointmentCriteria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        pastAppointmentCriteria.AppointmentStatusIDs = Me.m_PastAppointmentSearchCriteriaAppointmentStatusIDs


                        pastNutritionCriteria.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastNutritionCriteria.EndDate = TormevoDate.AddDays(-1)
                        pastNutritionCriteria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID

                        ' This criteria carries the current window for both scheduled fetches in
                        ' this branch, so those fetches never reach back before today.
                        commonSearchCriteriaNuttritionEducationClass.StartDate = TormevoDate.Today.Date
                        commonSearchCriteriaNuttritionEducationClass.EndDate = Me.CalendarSearchCriteria.EndDate
                        commonSearchCriteriaNuttritionEducationClass.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID

                        ' Each of the four actions assigns a different local, so the merge below
                        ' can read them independently once the wait returns.
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        scheduledAppointments = AppointmentModule.GetDefaultAppointmentData(commonSearchCriteriaNuttritionEducationClass)
                                                                    End Sub,
                                                                    Sub()
                                                                        commonResoult = AppointmentModule.ScheduledNutritionEducationClassSearch(commonSearchCriteriaNuttritionEducationClass)
                                                                    End Sub,
                                                                    Sub()
                                                                        'load past Nutrition education class before search 
                                                                        nutritionClassArray = LoadPastNutritionEducationClassesByLocation(pastNutritionCriteria)
                                                                    End Sub,
                                                                    Sub()
                                                                        aptArray = LoadPastAppointments(pastAppointmentCriteria)
                                                                    End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then
                        ' In the past-only branch the past appointment, past class and
                        ' class-with-appointments criteria all carry the full requested range.
                        pastAppointmentCriteria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        pastAppointmentCriteria.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastAppointmentCriteria.EndDate = Me.CalendarSearchCriteria.EndDate
                        pastAppointmentCriteria.AppointmentStatusIDs = Me.m_PastAppointmentSearchCriteriaAppointmentStatusIDs

                        pastNutritionCriteria.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastNutritionCriteria.EndDate = Me.CalendarSearchCriteria.EndDate
                        pastNutritionCriteria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID

                        ' Here this criteria covers the whole past range and feeds
                        ' NutritionEducationClassSearchWithApp, rather than a scheduled search as
                        ' in the branch above.
                        commonSearchCriteriaNuttritionEducationClass.StartDate = Me.CalendarSearchCriteria.StartDate
                        commonSearchCriteriaNuttritionEducationClass.EndDate = Me.CalendarSearchCriteria.EndDate
                        commonSearchCriteriaNuttritionEducationClass.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        ' The fourth action runs its own nested StartAsynchronousTasksAndWait over
                        ' the unsplit commonSearchCriteria, so it returns only after both of its
                        ' inner fetches finish.
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        nutritionClassArray = LoadPastNutritionEducationClassesByLocation(pastNutritionCriteria)
                                                                    End Sub,
                                                                    Sub()
                                                                        aptArray = LoadPastAppointments(pastAppointmentCriteria)
                                                                    End Sub,
                                                                    Sub()
                                                                        commonResoult = AppointmentModule.NutritionEducationClassSearchWithApp(commonSearchCriteriaNuttritionEducationClass)
                                                                    End Sub,
                                                                    Sub()
                                                                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                                                                        scheduledAppointments = AppointmentModule.GetDefaultAppointmentData(commonSearchCriteria)
                                                                                                                    End Sub,
                                                                                                        Sub()
                                                                                                            nutritionClassArray = AppointmentModule.ScheduledNutritionEducationClassSearch(commonSearchCriteria)
                                                                                                        End Sub})
                                                                    End Sub})
                    End If

                    ' Folds the classes from nutritionClassArray into commonResoult so that one
                    ' BuildCalendarData call handles every class. If commonResoult is empty it is
                    ' simply replaced by that list. For example, 0 and 3 items gives the 3-item
                    ' list itself, while 2 and 3 items gives 5 items in commonResoult's own list.
                    If Not nutritionClassArray Is Nothing AndAlso (nutritionClassArray.Count > 0) Then
                        If commonResoult Is Nothing OrElse commonResoult.Count = 0 Then
                            commonResoult = nutritionClassArray
                        Else
                            commonResoult.AddRange(nutritionClassArray)
                        End If
                    End If

                    ' The build order is default days, then appointments, then the merged classes.
                    ' Whichever list is first non-empty receives Nothing as its model.
                    If scheduledAppointments IsNot Nothing AndAlso scheduledAppointments.Count > 0 Then
                        model = BuildCalendarData(scheduledAppointments, model)
                    End If
                    If aptArray IsNot Nothing AndAlso aptArray.Count > 0 Then
                        model = BuildCalendarData(aptArray, model)
                    End If

                    If commonResoult IsNot Nothing AndAlso commonResoult.Count > 0 Then
                        model = BuildCalendarData(commonResoult, model)
                    End If

                ' This view combines appointments with staff events. Past staff events come from
                ' StaffEventSearchWithAppointments and current ones from
                ' ScheduledStaffEventSearch.
                Case ClinicMasterCalendarSearchType.AppointmentAndStaffEvent

                    ' No branch of this view narrows this criteria. When the range starts
                    ' before today and ends today or later, the scheduled searches use
                    ' commonSearchCriteriaStaff (today to the end date) and the past loads
                    ' their own criteria instead.
                    Dim commonSearchCriteria As StandardClinicSearchCriteria = GetCommonClinicSearchCriteria(Me.CalendarSearchCriteria)
                    Dim aptArray As New List(Of Model.Appointment)
                    Dim scheduledAppointments As New List(Of MasterCalendarDay)
                    Dim staffEvents As New List(Of StaffEvent)
                    ' Declared without New, so it stays Nothing unless the second or third branch
                    ' assigns it. The merge below checks for Nothing before using it.
                    Dim commonResoult As List(Of StaffEvent)
                    Dim pastAppointmentCriteria As New PastAppointmentSearchCriteria
                    Dim pastCommonSearchCriteriaStaff As New AppointmentSearchCriteriaBase
                    Dim commonSearchCriteriaStaff As New AppointmentSearchCriteriaBase
                    'If Me.CalendarSearchCriteria.StartDate = Today can get both both queries starDate > today or startDate= today 
                    If Me.CalendarSearchCriteria.StartDate = TormevoDate.Today.Date OrElse (Me.CalendarSearchCriteria.StartDate > TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate > TormevoDate.Today.Date) Then
                        ' When the range starts today or lies wholly in the future, appointments
                        ' and staff events are both searched over the full range, and no past load
                        ' runs.
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        aptArray = AppointmentModule.ScheduledAppointmentSearch(commonSearchCriteria)
                                                                    End Sub,
                                                                     Sub()
                                                                         staffEvents = AppointmentModule.ScheduledStaffEventSearch(commonSearchCriteria)
                                                                     End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Not Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then
                        ' In the split branch the past appointment and past staff criteria end at
                        ' TormevoDate.AddDays(-1), and the current staff criteria starts at today.
                        pastAppointmentCriteria.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastAppointmentCriteria.EndDate = TormevoDate.AddDays(-1)
                        pastAppointmentCriteria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        pastAppointmentCriteria.AppointmentStatusIDs = Me.m_PastAppointmentSearchCriteriaAppointmentStatusIDs

                        pastCommonSearchCriteriaStaff.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastCommonSearchCriteriaStaff.EndDate = TormevoDate.AddDays(-1)
                        pastCommonSearchCriteriaStaff.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID

                        ' The default-day and scheduled staff searches both use this
                        ' current-window criteria, so they do not repeat days that the past loads
                        ' cover.
                        commonSearchCriteriaStaff.StartDate = TormevoDate.Today.Date
                        commonSearchCriteriaStaff.EndDate = Me.CalendarSearchCriteria.EndDate
                        commonSearchCriteriaStaff.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID

                        ' Four fetches run together: two for the current window, then past
                        ' appointments, and then past staff events into commonResoult.
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        scheduledAppointments = AppointmentModule.GetDefaultAppointmentData(commonSearchCriteriaStaff)
                                                                    End Sub,
                                                                    Sub()
                                                                        staffEvents = AppointmentModule.ScheduledStaffEventSearch(commonSearchCriteriaStaff)
                                                                    End Sub,
                                                                    Sub()
                                                                        aptArray = LoadPastAppointments(pastAppointmentCriteria)
                                                                    End Sub,
                                                                    Sub()
                                                                        commonResoult = AppointmentModule.StaffEventSearchWithAppointments(pastCommonSearchCriteriaStaff)
                                                                    End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then
                        ' In the past-only branch both the appointment and staff loads get the
                        ' full range, and the two scheduled lists stay empty.
                        pastAppointmentCriteria.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastAppointmentCriteria.EndDate = Me.CalendarSearchCriteria.EndDate
                        pastAppointmentCriteria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        pastAppointmentCriteria.AppointmentStatusIDs = Me.m_PastAppointmentSearchCriteriaAppointmentStatusIDs
                        pastCommonSearchCriteriaStaff.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastCommonSearchCriteriaStaff.EndDate = Me.CalendarSearchCriteria.EndDate
                        pastCommonSearchCriteriaStaff.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        aptArray = LoadPastAppointments(pastAppointmentCriteria)
                                                                    End Sub,
                                                                    Sub()
                                                                        commonResoult = AppointmentModule.StaffEventSearchWithAppointments(pastCommonSearchCriteriaStaff)
                                                                    End Sub})
                    End If
                    ' Folds the past staff events into staffEvents. If staffEvents is empty its
                    ' reference is replaced; otherwise the past events are appended after the
                    ' scheduled ones, for example 4 scheduled and 2 past give 6.
                    If Not commonResoult Is Nothing AndAlso (commonResoult.Count > 0) Then
                        If staffEvents Is Nothing OrElse staffEvents.Count = 0 Then
                            staffEvents = commonResoult
                        Else
                            staffEvents.AddRange(commonResoult)
                        End If
                    End If

                    ' The build order is default days, then appointments, then staff events, with
                    ' each call receiving the model the previous call returned.
                    If scheduledAppointments IsNot Nothing AndAlso scheduledAppointments.Count > 0 Then
                        model = BuildCalendarData(scheduledAppointments, model)
                    End If
                    If aptArray IsNot Nothing AndAlso aptArray.Count > 0 Then
                        model = BuildCalendarData(aptArray, model)
                    End If
                    If staffEvents IsNot Nothing AndAlso staffEvents.Count > 0 Then
                        model = BuildCalendarData(staffEvents, model)
                    End If

                ' This view combines appointments, nutrition classes and staff events, so each
                ' kind has its own past and current fetch.
                Case ClinicMasterCalendarSearchType.AppointmentAndNutritionEducationClassAndStaffEvent

                    ' Only the first branch uses this criteria. The split and past-only branches
                    ' build their own window-specific objects instead.
                    Dim commonSearchCriteria As StandardClinicSearchCriteria = GetCommonClinicSearchCriteria(Me.CalendarSearchCriteria)
                    Dim aptArray As New List(Of Model.Appointment)
                    Dim pastNutritionEducationClass As New PastNutritionEducationClassSearchCriteria()
                    Dim pastNutritionArray As New List(Of NutritionEducationClass)
                    ' Although its name refers to nutrition classes, this criteria is only passed
                    ' to StaffEventSearchWithAppointments, for past staff events.
                    Dim commonNutritionEducationClassPast As New AppointmentSearchCriteriaBase()

                    Dim nutritionClassArray As New List(Of NutritionEducationClass)
                    ' Declared without New, so it is Nothing in the past-only branch, which never
                    ' assigns it. The merge below tests it for Nothing first.
                    Dim staffEventArray As List(Of StaffEvent)
                    Dim commonResoult As New List(Of StaffEvent)
                    Dim scheduledAppointments As New List(Of MasterCalendarDay)
                    Dim pastAppointmentCriteria As New PastAppointmentSearchCriteria
                    Dim commonAppointmentSearchCriteriaPast As New AppointmentSearchCriteriaBase


                    'If Me.CalendarSearchCriteria.StartDate = Today can get both both queries starDate > today or startDate= today 
                    If Me.CalendarSearchCriteria.StartDate = TormevoDate.Today.Date OrElse (Me.CalendarSearchCriteria.StartDate > TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate > TormevoDate.Today.Date) Then
                        ' Three scheduled searches run over the full range. scheduledAppointments
                        ' and the past lists stay empty in this branch.
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        aptArray = AppointmentModule.ScheduledAppointmentSearch(commonSearchCriteria)
                                                                    End Sub,
                                                                    Sub()
                                                                        nutritionClassArray = AppointmentModule.ScheduledNutritionEducationClassSearch(commonSearchCriteria)
                                                                    End Sub,
                                                                    Sub()
                                                                        staffEventArray = AppointmentModule.ScheduledStaffEventSearch(commonSearchCriteria)
                                                                    End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Not Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then
                        ' In the split branch the past appointment, past class and past staff
                        ' criteria all end at TormevoDate.AddDays(-1).
                        pastAppointmentCriteria.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastAppointmentCriteria.EndDate = TormevoDate.AddDays(-1)
                        pastAppointmentCriteria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        pastAppointmentCriteria.AppointmentStatusIDs = Me.m_PastAppointmentSearchCriteriaAppointmentStatusIDs


                        pastNutritionEducationClass.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastNutritionEducationClass.EndDate = TormevoDate.AddDays(-1)
                        pastNutritionEducationClass.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID


                        commonNutritionEducationClassPast.StartDate = Me.CalendarSearchCriteria.StartDate
                        commonNutritionEducationClassPast.EndDate = TormevoDate.AddDays(-1)
                        commonNutritionEducationClassPast.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID

                        ' Despite its name, this holds the current window, from today to the
                        ' end date, which the scheduled searches below use.
                        commonAppointmentSearchCriteriaPast.StartDate = TormevoDate.Today.Date
                        commonAppointmentSearchCriteriaPast.EndDate = Me.CalendarSearchCriteria.EndDate
                        commonAppointmentSearchCriteriaPast.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        ' Six fetches run together. The three current-window searches share
                        ' commonAppointmentSearchCriteriaPast, and the three past loads each have
                        ' their own criteria.
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        scheduledAppointments = AppointmentModule.GetDefaultAppointmentData(commonAppointmentSearchCriteriaPast)
                                                                    End Sub,
                                                                     Sub()
                                                                         nutritionClassArray = AppointmentModule.ScheduledNutritionEducationClassSearch(commonAppointmentSearchCriteriaPast)
                                                                     End Sub,
                                                                     Sub()
                                                                         staffEventArray = AppointmentModule.ScheduledStaffEventSearch(commonAppointmentSearchCriteriaPast)
                                                                     End Sub,
                                                                     Sub()
                                                                         'load past Nutrition education class before search 
                                                                         pastNutritionArray = LoadPastNutritionEducationClassesByLocation(pastNutritionEducationClass)
                                                                     End Sub,
                                                                     Sub()
                                                                         aptArray = LoadPastAppointments(pastAppointmentCriteria)
                                                                     End Sub,
                                                                    Sub()
                                                                        ' Past staff events are collected into
                                                                        ' commonResoult, and the scheduled staff events are
                                                                        ' appended to them after the wait.
                                                                        commonResoult = StaffEventSearchWithAppointments(commonNutritionEducationClassPast)
                                                                    End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then
                        ' In the past-only branch only three past loads run. The scheduled
                        ' appointment, class and staff lists keep their initial values.
                        pastAppointmentCriteria.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastAppointmentCriteria.EndDate = Me.CalendarSearchCriteria.EndDate
                        pastAppointmentCriteria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        pastAppointmentCriteria.AppointmentStatusIDs = Me.m_PastAppointmentSearchCriteriaAppointmentStatusIDs

                        pastNutritionEducationClass.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastNutritionEducationClass.EndDate = Me.CalendarSearchCriteria.EndDate
                        pastNutritionEducationClass.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        commonNutritionEducationClassPast.StartDate = Me.CalendarSearchCriteria.StartDate
                        commonNutritionEducationClassPast.EndDate = Me.CalendarSearchCriteria.EndDate
                        commonNutritionEducationClassPast.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        aptArray = LoadPastAppointments(pastAppointmentCriteria)
                                                                    End Sub,
                                                                    Sub()
                                                                        pastNutritionArray = LoadPastNutritionEducationClassesByLocation(pastNutritionEducationClass)
                                                                    End Sub,
                                                                     Sub()
                                                                         commonResoult = StaffEventSearchWithAppointments(commonNutritionEducationClassPast)
                                                                     End Sub})

                    End If

                    ' After this merge pastNutritionArray holds the classes from both windows,
                    ' despite its name, and it is the only class list passed to BuildCalendarData.
                    If nutritionClassArray IsNot Nothing AndAlso (nutritionClassArray.Count > 0) Then
                        If pastNutritionArray Is Nothing OrElse pastNutritionArray.Count = 0 Then
                            pastNutritionArray = nutritionClassArray
                        Else
                            pastNutritionArray.AddRange(nutritionClassArray)
                        End If
                    End If


                    ' Likewise, commonResoult ends up holding both past and scheduled staff
                    ' events. When it was empty, it becomes the staffEventArray list itself.
                    If staffEventArray IsNot Nothing AndAlso (staffEventArray.Count > 0) Then
                        If commonResoult Is Nothing OrElse commonResoult.Count = 0 Then
                            commonResoult = staffEventArray
                        Else
                            commonResoult.AddRange(staffEventArray)
                        End If
                    End If

                    ' The build order is default days, appointments, classes and then staff
                    ' events.
                    If scheduledAppointments IsNot Nothing AndAlso scheduledAppointments.Count > 0 Then
                        model = BuildCalendarData(scheduledAppointments, model)
                    End If
                    If aptArray IsNot Nothing AndAlso aptArray.Count > 0 Then
                        model = BuildCalendarData(aptArray, model)
                    End If

                    If pastNutritionArray IsNot Nothing AndAlso pastNutritionArray.Count > 0 Then
                        model = BuildCalendarData(pastNutritionArray, model)
                    End If

                    If commonResoult IsNot Nothing AndAlso (commonResoult.Count > 0) Then
                        model = BuildCalendarData(commonResoult, model)
                    End If
                ' Even this classes-only view also fetches default appointment days for the
                ' current window, and it builds those days first.
                Case ClinicMasterCalendarSearchType.NutrionEducationClassOnly

                    ' In the split branch this criteria is rewritten in place to the current
                    ' window, so it is not the full range there.
                    Dim commonSearchCriteria As StandardClinicSearchCriteria = GetCommonClinicSearchCriteria(Me.CalendarSearchCriteria)
                    Dim nutritionClasses As New List(Of NutritionEducationClass)
                    Dim scheduledAppointments As New List(Of MasterCalendarDay)
                    Dim commonResoult As New List(Of NutritionEducationClass)
                    Dim pastNutritionEducationClass As New PastNutritionEducationClassSearchCriteria

                    ''If Me.CalendarSearchCriteria.StartDate = Today can get both both queries starDate > today or startDate= today 
                    If Me.CalendarSearchCriteria.StartDate = TormevoDate.Today.Date OrElse (Me.CalendarSearchCriteria.StartDate > TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate > TormevoDate.Today.Date) Then
                        ' When the range starts today or lies in the future, the scheduled class
                        ' and default-day searches both cover the full range.
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        nutritionClasses = AppointmentModule.ScheduledNutritionEducationClassSearch(commonSearchCriteria)
                                                                    End Sub,
                                                                        Sub()
                                                                            scheduledAppointments = AppointmentModule.GetDefaultAppointmentData(commonSearchCriteria)
                                                                        End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Not Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then
                        ' The split branch loads past classes up to TormevoDate.AddDays(-1) into
                        ' commonResoult.
                        pastNutritionEducationClass.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastNutritionEducationClass.EndDate = TormevoDate.AddDays(-1)
                        pastNutritionEducationClass.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        ' Unlike the earlier cases, which build a separate current-window object,
                        ' this case narrows the shared criteria in place. Both scheduled calls
                        ' below therefore see today to the end date, with ClinicID taken from the
                        ' first group.
                        commonSearchCriteria.StartDate = TormevoDate.Today.Date
                        commonSearchCriteria.EndDate = Me.CalendarSearchCriteria.EndDate
                        commonSearchCriteria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        nutritionClasses = AppointmentModule.ScheduledNutritionEducationClassSearch(commonSearchCriteria)
                                                                    End Sub,
                                                                        Sub()
                                                                            scheduledAppointments = AppointmentModule.GetDefaultAppointmentData(commonSearchCriteria)
                                                                        End Sub,
                                                                       Sub()
                                                                           commonResoult = LoadPastNutritionEducationClassesByLocation(pastNutritionEducationClass)
                                                                       End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then
                        ' In the past-only branch a single past class load covers the full range,
                        ' still run through StartAsynchronousTasksAndWait. The scheduled lists
                        ' stay empty.
                        pastNutritionEducationClass.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID

                        pastNutritionEducationClass.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastNutritionEducationClass.EndDate = Me.CalendarSearchCriteria.EndDate
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        commonResoult = LoadPastNutritionEducationClassesByLocation(pastNutritionEducationClass)
                                                                    End Sub})
                    End If
                    ' Appends the scheduled classes to the past ones, or replaces commonResoult
                    ' when no past classes came back.
                    If nutritionClasses IsNot Nothing AndAlso (nutritionClasses.Count > 0) Then
                        If commonResoult Is Nothing OrElse commonResoult.Count = 0 Then
                            commonResoult = nutritionClasses
                        Else
                            commonResoult.AddRange(nutritionClasses)
                        End If
                    End If
                    If scheduledAppointments IsNot Nothing AndAlso scheduledAppointments.Count > 0 Then
                        ' No earlier call has assigned model in this case, so passing Nothing here
                        ' is the same as passing model. If there are no default days, the class
                        ' call below starts from Nothing instead.
                        model = BuildCalendarData(scheduledAppointments, Nothing)
                    End If

                    If commonResoult IsNot Nothing AndAlso commonResoult.Count > 0 Then
                        model = BuildCalendarData(commonResoult, model)
                    End If
                ' This view combines nutrition classes and staff events, and like the classes-only
                ' view it also fetches default appointment days for the current window.
                Case ClinicMasterCalendarSearchType.NutrionEducationClassAndStaffEvent

                    ' Built from the Criteria parameter, while the date tests and the past
                    ' criteria below read Me.CalendarSearchCriteria.
                    Dim commonSearchCriteria As StandardClinicSearchCriteria = GetCommonClinicSearchCriteria(Criteria)
                    Dim nutritionClasses As New List(Of NutritionEducationClass)
                    Dim scheduledAppointments As New List(Of MasterCalendarDay)
                    Dim commonResoult As New List(Of NutritionEducationClass)
                    Dim pastNutritionEducationClass As New PastNutritionEducationClassSearchCriteria

                    Dim pastCommonSearchCriteriaStaff As New AppointmentSearchCriteriaBase()

                    ' Declared without New, so it stays Nothing in the first branch. The staff
                    ' merge below checks for that.
                    Dim commonResoultStaff As List(Of StaffEvent)
                    Dim staffArray As New List(Of StaffEvent)


                    ''If Me.CalendarSearchCriteria.StartDate = Today can get both both queries starDate > today or startDate= today 
                    If Me.CalendarSearchCriteria.StartDate = TormevoDate.Today.Date OrElse (Me.CalendarSearchCriteria.StartDate > TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate > TormevoDate.Today.Date) Then
                        ' When the range starts today or lies in the future, the three scheduled
                        ' searches share the full-range criteria.
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        nutritionClasses = AppointmentModule.ScheduledNutritionEducationClassSearch(commonSearchCriteria)
                                                                    End Sub,
                                                                        Sub()
                                                                            scheduledAppointments = AppointmentModule.GetDefaultAppointmentData(commonSearchCriteria)
                                                                        End Sub,
                                                                        Sub()
                                                                            staffArray = AppointmentModule.ScheduledStaffEventSearch(commonSearchCriteria)
                                                                        End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Not Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then

                        ' The past class and past staff criteria both run from the start date to
                        ' TormevoDate.AddDays(-1).
                        pastNutritionEducationClass.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastNutritionEducationClass.EndDate = TormevoDate.AddDays(-1)
                        pastNutritionEducationClass.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID

                        pastCommonSearchCriteriaStaff.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastCommonSearchCriteriaStaff.EndDate = TormevoDate.AddDays(-1)
                        pastCommonSearchCriteriaStaff.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID


                        ' As in the classes-only view, the shared criteria is narrowed in place to
                        ' today through the end date, with the first group's ID.
                        commonSearchCriteria.StartDate = TormevoDate.Today.Date
                        commonSearchCriteria.EndDate = Me.CalendarSearchCriteria.EndDate
                        commonSearchCriteria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID

                        ' Five fetches run together: three over the current window and two over
                        ' the past window.
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        nutritionClasses = AppointmentModule.ScheduledNutritionEducationClassSearch(commonSearchCriteria)
                                                                    End Sub,
                                                                        Sub()
                                                                            scheduledAppointments = AppointmentModule.GetDefaultAppointmentData(commonSearchCriteria)
                                                                        End Sub,
                                                                        Sub()
                                                                            staffArray = AppointmentModule.ScheduledStaffEventSearch(commonSearchCriteria)
                                                                        End Sub,
                                                                       Sub()
                                                                           commonResoult = LoadPastNutritionEducationClassesByLocation(pastNutritionEducationClass)
                                                                       End Sub,
                                                                        Sub()
                                                                            commonResoultStaff = StaffEventSearchWithAppointments(pastCommonSearchCriteriaStaff)
                                                                        End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then


                        ' In the past-only branch just the two past loads run, each over the full
                        ' range.
                        pastNutritionEducationClass.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastNutritionEducationClass.EndDate = Me.CalendarSearchCriteria.EndDate
                        pastNutritionEducationClass.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID


                        pastCommonSearchCriteriaStaff.StartDate = Me.CalendarSearchCriteria.StartDate
                        pastCommonSearchCriteriaStaff.EndDate = Me.CalendarSearchCriteria.EndDate
                        pastCommonSearchCriteriaStaff.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID

                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        commonResoult = LoadPastNutritionEducationClassesByLocation(pastNutritionEducationClass)
                                                                    End Sub,
                                                                         Sub()
                                                                             commonResoultStaff = StaffEventSearchWithAppointments(pastCommonSearchCriteriaStaff)
                                                                         End Sub})

                    End If
                    ' Puts past and scheduled classes into one list, replacing commonResoult when
                    ' it came back empty.
                    If nutritionClasses IsNot Nothing AndAlso (nutritionClasses.Count > 0) Then
                        If commonResoult Is Nothing OrElse commonResoult.Count = 0 Then
                            commonResoult = nutritionClasses
                        Else
                            commonResoult.AddRange(nutritionClasses)
                        End If
                    End If
                    ' Puts scheduled and past staff events into staffArray. When staffArray is
                    ' empty, its reference is replaced by the past list.
                    If commonResoultStaff IsNot Nothing AndAlso (commonResoultStaff.Count > 0) Then
                        If staffArray Is Nothing OrElse staffArray.Count = 0 Then
                            staffArray = commonResoultStaff
                        Else
                            staffArray.AddRange(commonResoultStaff)
                        End If
                    End If


                    ' Default days are built first, starting from Nothing, then classes, then
                    ' staff events.
                    If scheduledAppointments IsNot Nothing AndAlso scheduledAppointments.Count > 0 Then
                        model = BuildCalendarData(scheduledAppointments, Nothing)
                    End If

                    If commonResoult IsNot Nothing AndAlso commonResoult.Count > 0 Then
                        model = BuildCalendarData(commonResoult, model)
                    End If
                    If staffArray IsNot Nothing AndAlso staffArray.Count > 0 Then
                        model = BuildCalendarData(staffArray, model)
                    End If

                ' This view covers staff events only, plus default appointment days for the
                ' current window.
                Case ClinicMasterCalendarSearchType.StaffEventOnly
                    Dim staffEvents As New List(Of StaffEvent)
                    Dim scheduledAppointments As New List(Of MasterCalendarDay)
                    Dim commonSearchCriteria As StandardClinicSearchCriteria = GetCommonClinicSearchCriteria(Me.CalendarSearchCriteria)
                    Dim commonResoultStaff As New List(Of StaffEvent)
                    Dim commonSearchCriteriaStaffPast As New AppointmentSearchCriteriaBase

                    ''If Me.CalendarSearchCriteria.StartDate = Today can get both both queries starDate > today or startDate= today 
                    If Me.CalendarSearchCriteria.StartDate = TormevoDate.Today.Date OrElse (Me.CalendarSearchCriteria.StartDate > TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate > TormevoDate.Today.Date) Then
                        ' The default days and scheduled staff events are fetched over the full
                        ' range, with no past load.
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        scheduledAppointments = AppointmentModule.GetDefaultAppointmentData(commonSearchCriteria)
                                                                    End Sub,
                                                                        Sub()
                                                                            staffEvents = AppointmentModule.ScheduledStaffEventSearch(commonSearchCriteria)
                                                                        End Sub})

                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Not Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then

                        ' Past staff events cover the start date up to TormevoDate.AddDays(-1).
                        commonSearchCriteriaStaffPast.StartDate = Me.CalendarSearchCriteria.StartDate
                        commonSearchCriteriaStaffPast.EndDate = TormevoDate.AddDays(-1)
                        commonSearchCriteriaStaffPast.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID

                        ' The shared criteria is narrowed in place, so both scheduled fetches use
                        ' today to the end date.
                        commonSearchCriteria.StartDate = TormevoDate.Today.Date
                        commonSearchCriteria.EndDate = Me.CalendarSearchCriteria.EndDate
                        commonSearchCriteria.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        scheduledAppointments = AppointmentModule.GetDefaultAppointmentData(commonSearchCriteria)
                                                                    End Sub,
                                                                        Sub()
                                                                            staffEvents = AppointmentModule.ScheduledStaffEventSearch(commonSearchCriteria)
                                                                        End Sub,
                                                                        Sub()
                                                                            commonResoultStaff = StaffEventSearchWithAppointments(commonSearchCriteriaStaffPast)
                                                                        End Sub})


                    ElseIf Me.CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso Me.CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then

                        ' In the past-only branch one past staff load over the full range runs
                        ' through StartAsynchronousTasksAndWait, and scheduledAppointments stays
                        ' empty.
                        commonSearchCriteriaStaffPast.StartDate = Me.CalendarSearchCriteria.StartDate
                        commonSearchCriteriaStaffPast.EndDate = Me.CalendarSearchCriteria.EndDate
                        commonSearchCriteriaStaffPast.ClinicID = Me.CalendarSearchCriteria.Groups(0).ID
                        StartAsynchronousTasksAndWait(New Action() {Sub()
                                                                        commonResoultStaff = StaffEventSearchWithAppointments(commonSearchCriteriaStaffPast)
                                                                    End Sub})

                    End If
                    ' Appends past staff events after the scheduled ones, or uses the past list
                    ' alone when there are no scheduled events.
                    If commonResoultStaff IsNot Nothing AndAlso (commonResoultStaff.Count > 0) Then
                        If staffEvents Is Nothing OrElse staffEvents.Count = 0 Then
                            staffEvents = commonResoultStaff
                        Else
                            staffEvents.AddRange(commonResoultStaff)
                        End If
                    End If
                    ' Default days come first, then staff events, with the staff call starting
                    ' from Nothing when there are no days.
                    If scheduledAppointments IsNot Nothing AndAlso scheduledAppointments.Count > 0 Then
                        model = BuildCalendarData(scheduledAppointments, Nothing)
                    End If

                    If staffEvents IsNot Nothing AndAlso staffEvents.Count > 0 Then
                        model = BuildCalendarData(staffEvents, model)
                    End If

                ' The availability search has no date split. The module call receives the
                ' converted criteria and returns the calendar days directly.
                Case ClinicMasterCalendarSearchType.AppointmentsAvailability

                    ' DirectCast requires Criteria to be the view-model
                    ' AppointmentAvailabilitySearchCriteria. Any other type throws
                    ' InvalidCastException, which the Catch below logs.
                    Dim availabilityCriteria As Tormevo.Model.AppointmentAvailabilitySearchCriteria = ConvertToModelAppointmentAvailabilitySearchCriteria(DirectCast(Criteria, AppointmentAvailabilitySearchCriteria))

                    Dim appointmentAvailability As List(Of MasterCalendarDay) = AppointmentModule.SearchAppointmentsForAvailability(availabilityCriteria)

                    ' The single-argument overload builds the model from this one list, with no
                    ' earlier model to add to.
                    model = BuildCalendarData(appointmentAvailability)

                    ' Success here is judged by AvailableTimeSlots, while the other searches judge
                    ' it by ScheduledEvents.
                    If model.AvailableTimeSlots IsNot Nothing AndAlso model.AvailableTimeSlots.Count > 0 Then
                        searchEvent = New StatusMessageEventArgs("Search completed.", StatusMessageTypeEnum.Informational)
                    Else
                        Dim msg As String = "No availability found."

                        ' A more specific message is built only when at least one appointment type
                        ' filter was given.
                        If availabilityCriteria.AppointmentTypeSearchFilters IsNot Nothing AndAlso availabilityCriteria.AppointmentTypeSearchFilters.Count > 0 Then
                            ' Because the list is known to be non-empty, FirstOrDefault yields the
                            ' first filter. Only that filter's type is named, even when there are
                            ' several.
                            Dim appointmentTypeID = availabilityCriteria.AppointmentTypeSearchFilters.FirstOrDefault.AppointmentTypeID
                            ' The type name is looked up by ID in the clinic's own appointment
                            ' types. If no type matches, the generic message is kept.
                            Dim foundAppointmentType As Model.AppointmentType = Me.Clinic.AppointmentTypes.Where(Function(apptType) apptType.ID = appointmentTypeID).FirstOrDefault
                            If foundAppointmentType IsNot Nothing Then
                                msg = "No availability found while searching for " & foundAppointmentType.Name & " appointments. Select a different appointment type to see calendar availability."
                            End If
                        End If

                        searchEvent = New StatusMessageEventArgs(msg, StatusMessageTypeEnum.Informational)
                    End If

                    ' Publishes the message through the event aggregator, so whatever subscribes
                    ' to ShowStatusMessageBoxEvent reports the outcome of the search.
                    EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(searchEvent)

                Case ClinicMasterCalendarSearchType.NutritionalEducationClassAvailability

                    ' DirectCast requires Criteria to be the view-model
                    ' NutritionEducationClassSearchCriteria before it is converted to the model
                    ' type. Any other type throws, and the Catch logs it.
                    Dim nutritionClassCriteria As Tormevo.Model.NutritionEducationClassSearchCriteria = ConvertToModelNutritionEducationClassSearchCriteria(DirectCast(Criteria, NutritionEducationClassSearchCriteria))
                    Dim nutritionEducationClasses As List(Of NutritionEducationClass) = AppointmentModule.SearchNutritionEducationClassAvailability(nutritionClassCriteria)
                    nutritionEducationClasses = AppointmentModule.SearchNutritionEducationClassAvailability(nutritionClassCriteria)
                    ' The model is built from the class list alone, so it holds only the returned
                    ' classes.
                    model = BuildCalendarData(nutritionEducationClasses)

                    ' Checks for Nothing at each step before counting, and reports success only
                    ' when the built model has at least one scheduled event.
                    If model IsNot Nothing AndAlso model.ScheduledEvents IsNot Nothing AndAlso model.ScheduledEvents.Count > 0 Then
                        searchEvent = New StatusMessageEventArgs("Search completed.", StatusMessageTypeEnum.Informational)
                    Else
                        searchEvent = New StatusMessageEventArgs("No availability found.", StatusMessageTypeEnum.Informational)
                    End If

                    EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(searchEvent)

                Case ClinicMasterCalendarSearchType.ScheduledAppointment

                    Dim appointments As New List(Of Model.Appointment)
                    ' Here Criteria is passed to the converter without a cast, so this conversion
                    ' decides which criteria types are accepted.
                    Dim scheduledAppointmentCriteria As Tormevo.Model.ScheduledAppointmentSearchCriteria = ConvertToModelScheduledAppointmentSearchCriteria(Criteria)
                    appointments = AppointmentModule.ScheduledAppointmentSearch(scheduledAppointmentCriteria)
                    ' The appointments are built into a new model, with no other list combined
                    ' with them.
                    model = BuildCalendarData(appointments)

                    ' Both the model and its ScheduledEvents are checked for Nothing before the
                    ' count is read.
                    If model IsNot Nothing AndAlso model.ScheduledEvents IsNot Nothing AndAlso model.ScheduledEvents.Count > 0 Then
                        searchEvent = New StatusMessageEventArgs("Search completed.", StatusMessageTypeEnum.Informational)
                    Else
                        searchEvent = New StatusMessageEventArgs("No scheduled appointments found.", StatusMessageTypeEnum.Informational)
                    End If

                    EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(searchEvent)

                Case ClinicMasterCalendarSearchType.ScheduledStaffEventSearch


                    Dim StaffEvents As New List(Of StaffEvent)

                    ' This line narrows Criteria to ScheduledStaffEventSearchCriteria without a
                    ' cast, which compiles only with Option Strict Off. At run time a different
                    ' type throws InvalidCastException, which is caught below.
                    Dim searchcriteria As ScheduledStaffEventSearchCriteria = Criteria
                    ' Copies the title, the exact-title flag and the date range into the model
                    ' criteria. ClinicID is set separately below.
                    Dim staffEventCriteria As New Tormevo.Model.ScheduledStaffEventSearchCriteria With _
                        {.Title = searchcriteria.Title, .IsTitleExact = searchcriteria.IsTitleExact, .StartDate = searchcriteria.StartDate, .EndDate = searchcriteria.EndDate}
                    ' An explicit ClinicID takes precedence. Groups(0) is read only when ClinicID
                    ' has no value, so only that path needs a group.
                    If searchcriteria.ClinicID.HasValue Then
                        staffEventCriteria.ClinicID = CInt(searchcriteria.ClinicID)
                    Else
                        staffEventCriteria.ClinicID = searchcriteria.Groups(0).ID
                    End If

                    ' Staff events are searched by location over the copied date range, without
                    ' splitting it around today.
                    StaffEvents = AppointmentModule.StaffEventSearchByLocation(staffEventCriteria)
                    model = BuildCalendarData(StaffEvents)

                    If model IsNot Nothing AndAlso model.ScheduledEvents IsNot Nothing AndAlso model.ScheduledEvents.Count > 0 Then
                        searchEvent = New StatusMessageEventArgs("Search completed.", StatusMessageTypeEnum.Informational)
                    Else
                        searchEvent = New StatusMessageEventArgs("No staff events found.", StatusMessageTypeEnum.Informational)
                    End If

                    EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(searchEvent)


            End Select

            ' Runs after every case, including a type that matched no case, and receives the
            ' original Criteria. model may still be Nothing here if no list produced data.
            LoadHolidays(model, Criteria)

            ' The Call keyword has no effect. Hours of operation are added after holidays, to the
            ' same model object.
            Call LoadClinicHoursOfOperation(model, Criteria)

            ' The model returned is the one handed to the holiday and hours steps.
            Return model
        Catch ex As Exception
            ' The exception is logged under the Scheduling module and not rethrown, so the
            ' function ends without reaching Return and yields Nothing, the default for its
            ' reference return type.
            TormevoUnhandledException.Log(ex, NavModules.Scheduling)
        End Try
    End Function


End Class
