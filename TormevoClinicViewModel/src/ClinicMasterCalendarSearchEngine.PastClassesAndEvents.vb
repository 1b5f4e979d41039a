Imports Tormevo.Model

Partial Public Class ClinicMasterCalendarSearchEngine
    Inherits MasterCalendarSearchEngine

    ' Once we load these once as part of a range, we won't have to load them again until after the list is invalidated

    ' Used to compare a search criteria when loading to compare against the current criteria

    ''' <summary>
    ''' Loads the past nutrition education classes.
    ''' </summary>
    ''' <param name="Criteria">The criteria.</param>
    Private Function LoadPastNutritionEducationClasses(Criteria As PastNutritionEducationClassSearchCriteria) As List(Of NutritionEducationClass)
        ' A placeholder with clinic 0 and minimum dates lets the comparisons below run on the
        ' first call without a null check.
        If m_SavedPastNEClassSearchCriteria Is Nothing Then
            m_SavedPastNEClassSearchCriteria = New AppointmentSearchCriteriaBase() With {.ClinicID = 0, .StartDate = Date.MinValue, .EndDate = Date.MinValue}
        End If

        ' Reload when nothing is cached, the clinic differs, or the requested dates reach outside
        ' the saved range. Saved 1–31 March: a 5–20 March search uses the cache, but 25 March–5
        ' April reloads.
        If m_LoadedPastNutritionEducationClasses Is Nothing OrElse
            m_LoadedPastNutritionEducationClasses.Count = 0 OrElse
            Criteria.ClinicID <> m_SavedPastNEClassSearchCriteria.ClinicID OrElse
            Criteria.StartDate < m_SavedPastNEClassSearchCriteria.StartDate OrElse
            Criteria.EndDate > m_SavedPastNEClassSearchCriteria.EndDate Then
            Dim _Classes = AppointmentModule.GetPastNutritionEducationClasses(Criteria)

            ' An empty result leaves both the cache and the saved criteria unchanged, so the next
            ' search will load again.
            If _Classes IsNot Nothing AndAlso _Classes.Any() Then
                If m_LoadedPastNutritionEducationClasses Is Nothing OrElse Criteria.ClinicID <> m_SavedPastNEClassSearchCriteria.ClinicID Then
                    m_LoadedPastNutritionEducationClasses = New List(Of NutritionEducationClass)(_Classes)
                Else
                    For Each _Class In _Classes
                        ' A class counts as a duplicate when its date, start time and location ID
                        ' match. A cached class with no location never matches.
                        If Not m_LoadedPastNutritionEducationClasses.Any(Function(_NewClass) _NewClass.ScheduledDate.Date = _Class.ScheduledDate.Date AndAlso _NewClass.ScheduledStartTime = _Class.ScheduledStartTime AndAlso _NewClass.ClassLocation IsNot Nothing AndAlso _Class.ClassLocation IsNot Nothing AndAlso _NewClass.ClassLocation.ID = _Class.ClassLocation.ID) Then
                            m_LoadedPastNutritionEducationClasses.Add(_Class)
                        End If
                    Next
                End If
                ' This replaces the saved range rather than widening it, so later cache hits must
                ' fall inside the most recent loaded range.
                m_SavedPastNEClassSearchCriteria = Criteria
            End If

            ' This returns only the fresh results, not the merged cache.
            Return _Classes
        Else
            ' Instead of coming over the WCF, instead we'll just take what we've already loaded and use it instead.
            Return m_LoadedPastNutritionEducationClasses.Where(Function(_Class) (_Class.StartTime >= Criteria.SearchStartTime) _
                                AndAlso (_Class.EndTime <= Criteria.SearchEndTime)).ToList()
        End If
    End Function

    ''' <summary>
    ''' Loads the past nutrition education classes held at the criteria's clinic.
    ''' </summary>
    ''' <param name="Criteria">The criteria.</param>
    Private Function LoadPastNutritionEducationClassesByLocation(Criteria As PastNutritionEducationClassSearchCriteria) As List(Of NutritionEducationClass)
        Return LoadPastNutritionEducationClasses(Criteria)
    End Function

    ''' <summary>
    ''' Loads the past staff events.
    ''' </summary>
    ''' <param name="Criteria">The criteria.</param>
    Private Function LoadPastStaffEvents(Criteria As AppointmentSearchCriteriaBase) As List(Of StaffEvent)
        If m_SavedPastStaffEventsSearchCriteria Is Nothing Then
            m_SavedPastStaffEventsSearchCriteria = New AppointmentSearchCriteriaBase() With {.ClinicID = 0, .StartDate = Date.MinValue, .EndDate = Date.MinValue}
        End If

        If m_LoadedPastStaffEvents Is Nothing OrElse
            m_LoadedPastStaffEvents.Count = 0 OrElse
            Criteria.ClinicID <> m_SavedPastStaffEventsSearchCriteria.ClinicID OrElse
            Criteria.StartDate < m_SavedPastStaffEventsSearchCriteria.StartDate OrElse
            Criteria.EndDate > m_SavedPastStaffEventsSearchCriteria.EndDate Then
            Dim _staffevents = AppointmentModule.DefaultStaffEventSearch(Criteria)

            If _staffevents IsNot Nothing AndAlso _staffevents.Any() Then
                If m_LoadedPastStaffEvents Is Nothing Then
                    m_LoadedPastStaffEvents = New List(Of StaffEvent)(_staffevents)
                Else
                    For Each _StaffEvent In _staffevents
                        ' A staff event counts as a duplicate when its date, start time and clinic
                        ' match.
                        If Not m_LoadedPastStaffEvents.Any(Function(_NewStaffEvent) _NewStaffEvent.ScheduledDate.Date = _StaffEvent.ScheduledDate.Date AndAlso _NewStaffEvent.ScheduledStartTime = _StaffEvent.ScheduledStartTime AndAlso _NewStaffEvent.ClinicID = _StaffEvent.ClinicID) Then
                            m_LoadedPastStaffEvents.Add(_StaffEvent)
                        End If
                    Next
                End If
                m_SavedPastStaffEventsSearchCriteria = Criteria
            End If

            Return _staffevents
        Else
            ' Instead of coming over the WCF, instead we'll just take what we've already loaded and use it instead.
            Return m_LoadedPastStaffEvents.Where(Function(_StaffEvent) _StaffEvent.ClinicID = Criteria.ClinicID AndAlso
                                             (_StaffEvent.StartTime >= Criteria.SearchStartTime) _
                                AndAlso (_StaffEvent.EndTime <= Criteria.SearchEndTime)).ToList()
        End If
    End Function

End Class
