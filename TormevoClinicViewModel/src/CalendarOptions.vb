''' <summary>
''' Groups the enumerations that configure a calendar task: which view and sub-view to show, which
''' search panel, which template mode, and which search engine, criteria and filter kinds to use.
''' CalendarTaskEngine uses the member names, not their numbers. It uses a CalendarTaskContexts name
''' as the key into the options resource dictionary. It uses a SearchEngines or SearchCriterias name
''' as the class name to instantiate. Renaming a member therefore changes which resource or class is
''' looked up. Only CalendarTaskContexts assigns explicit values (0 to 18). The other enums number
''' from 0, so each one's first member is the default for an unset option.
''' </summary>
Public Class CalendarOptions
    Enum ViewModes
        DayView
        MonthView
        YearView
        DataGridView
    End Enum

    Enum DayViewModes
        DefaultView
        AppointmentsOnlyView
        ScheduledEventsOnlyView
    End Enum

    Enum MonthViewModes
        DefaultView
        AppointmentsOnlyView
        ScheduledEventsOnlyView
    End Enum

    Enum YearViewModes
        DefaultView
    End Enum

    Enum DataGridViewModes
        DefaultView
        ScheduledEventView
    End Enum

    Enum SideBarViewModes
        DefaultView
    End Enum

    Enum SearchPanelViewModes
        ShowNone
        ShowAppointmentSearchPanel
        ShowAppointmentAvailabilitySearchPanel
        ShowNutritionEducationClassSearchPanel
        ShowStaffEventSearchPanel
        ShowVendorTrainingClassSearchPanel
    End Enum

    Enum CalendarTaskContexts
        ApplyTemplateDefaultTask = 0
        ClinicDefaultAppointmentTaskContext = 1
        ClinicAppointmentAndNutritionEducationClassTaskContext = 2
        ClinicAppointmentAndStaffEventsTaskContext = 3
        ClinicAppointmentAndNutritionEducationClassAndStaffEventsTaskContext = 4
        ClinicFamilyNextAppointmentsAvailabilityTaskContext = 5
        ClinicNutritionEducationClassOnlyTaskContext = 6
        ClinicNutritionEducationClassAndStaffEventsTaskContext = 7
        ClinicStaffEventsOnlyTaskContext = 8
        SearchClinicMasterCalendarScheduledStaffEventsTaskContext = 9
        SearchClinicMasterCalendarScheduledEventsTaskContext = 10
        SearchClinicMasterCalendarAppointmentsAvailabilityTaskContext = 11
        SearchNutrionEducationClassAvailabilityTaskContext = 12
        DeafultVendorTrainingEventsTaskContext = 13
        ScheduledVendorTrainingEventsTaskContext = 14
        StaffTrainingCreateEventTaskContext = 15
        StaffTrainingDefaultViewEventsTaskContext = 16
        StateAndLocalAgencyScheduledStaffEventsTaskContext = 17
        StateAndLocalAgencyDefaultStaffEventsTaskContext = 18
    End Enum

    Enum SearchEngines
        MasterCalendarSearchEngine
        ClinicMasterCalendarSearchEngine
        VendorTrainingCalendarSearchEngine
        StaffTrainingCalendarSearchEngine
        StaffEventCalendarSearchEngine
    End Enum

    Enum SearchCriterias
        MasterCalendarSearchCriteria
        DefaultAppointmentSearchCriteria
        AppointmentAndNutrionEducationClassCriteria
        AppointmentAndStaffEventCriteria
        AppointmentAndNutrionEducationClassAndStaffEventCriteria
        NutrionEducationClassOnlyCriteria
        NutrionEducationClassAndStaffEventCriteria
        StaffEventOnlyCriteria
        ScheduledAppointmentSearchCriteria
        AppointmentAvailabilitySearchCriteria
        NutritionEducationClassSearchCriteria
        ScheduledVendorTrainingEventSearchCriteria
        VendorTrainingAppointmentAvailabilitySearchCriteria
        ScheduledStaffTrainingEventSearchCriteria
        ScheduledStaffEventSearchCriteria
    End Enum

    Enum Filters
        MasterCalendarFilter
        AppointmentTypeSearchFilter
    End Enum

    Enum ApplyTemplateModes
        DefaultView
        ConflictView
        HoursOfOperation
        Asset
        NutritionEducationClasses
        ResourceBased
        NumberBased
    End Enum

End Class
