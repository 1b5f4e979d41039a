' Extends the master calendar search engine with clinic-specific state for searching a clinic's
' calendar. The Clinic property resolves the clinic from the first group in the search criteria
' and caches it. IsNumberBaseBasedCalendar is derived from that clinic's configuration. Shared
' fields keep holidays, non-work days, loaded past events and the criteria used to load them
' across all instances.
Imports Tormevo.Logging
Imports Tormevo.Model
Imports Tormevo.Framework
Imports System.ComponentModel

Partial Public Class ClinicMasterCalendarSearchEngine
    Inherits MasterCalendarSearchEngine

#Region " Class Member Declarations "
    Private m_Clinic As Model.Clinic = Nothing
    Private m_FirstDayofWeek As DayOfWeek
    Private m_CalendarSearchType As ClinicMasterCalendarSearchType

    Private m_FamilyEventCounter As Integer = 0

    Private Shared m_Holidays As List(Of Holiday)
    Private Shared m_ListOfNonWorkDaysOfWeek As List(Of DayOfWeek)

    ''' <summary>
    ''' These lists are Shared, so past events loaded through one instance stay visible to every
    ''' other instance, alongside the saved criteria below.
    ''' </summary>
    Private Shared m_LoadedPastAppointments As List(Of Model.Appointment)
    Private Shared m_LoadedPastNutritionEducationClasses As List(Of NutritionEducationClass)
    Private Shared m_LoadedPastStaffEvents As List(Of StaffEvent)

    Private Shared m_SavedPastApptSearchCriteria As Model.AppointmentSearchCriteriaBase
    Private Shared m_SavedPastNEClassSearchCriteria As Model.AppointmentSearchCriteriaBase
    Private Shared m_SavedPastStaffEventsSearchCriteria As Model.AppointmentSearchCriteriaBase

    ''' <summary>
    ''' Shared open-access slot type: it counts as available and affects the availability panel but
    ''' not the events panel.
    ''' </summary>
    Private Shared m_OpenAccessSlotType As ICalendarSlotType = New CalendarSlotType() With {.PrecedenceID = CInt(AppointmentModule.TimeSlotType.OpenAccess), .Name = AppointmentModule.TimeSlotType.OpenAccess.StringValue, .EffectsAvailabilityPanel = True, .EffectsEventsPanel = False, .IsAvailable = True}
    Private Shared m_AssetEventSubType As CalendarEventSubType = New CalendarEventSubType() With {.Name = "General Availability", .Description = "General Availability", .EventType = CalendarEventType.CalendarAppointment, .ShortName = "Asset"}
    Private Shared m_PastAppointmentSearchCriteriaAppointmentStatusIDs As List(Of Integer) = {5, 4, 1}.ToList
#End Region

#Region " Class Property Declarations "
    Public Property CalendarSearchType() As ClinicMasterCalendarSearchType
        Get
            Return m_CalendarSearchType
        End Get
        Set(ByVal value As ClinicMasterCalendarSearchType)
            m_CalendarSearchType = value
        End Set
    End Property
    Public ReadOnly Property Clinic() As Model.Clinic
        Get
            ' The clinic is looked up again only when nothing is cached or Groups(0) now names a
            ' different clinic. Groups must therefore hold at least one entry.
            If m_Clinic Is Nothing OrElse m_Clinic.ID <> CalendarSearchCriteria.Groups(0).ID Then
                ' When the IDs match, the current clinic object is reused instead of being fetched
                ' by ID.
                If CalendarSearchCriteria.Groups(0).ID = Model.Clinic.Current.ID Then
                    m_Clinic = Model.Clinic.Current
                Else
                    m_Clinic = Model.Clinic.GetClinic(CalendarSearchCriteria.Groups(0).ID)
                End If
            End If
            Return m_Clinic
        End Get
    End Property

    Public ReadOnly Property IsNumberBaseBasedCalendar() As Boolean
        Get
            ' True when the clinic does not use resource-based templates.
            Return Not Clinic.Configuration.UsesResourceBasedTemplates
        End Get
    End Property
#End Region

#Region " Class Constructor(s) "
    Public Sub New()
    End Sub
#End Region

End Class
