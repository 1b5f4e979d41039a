' Turns one weekday's template time slots (appointment, asset, clinic-hours or nutrition class
' slots) into display text: a collection of headed details, each holding sub-detail lines. Each
' constructor handles one slot kind and formats every time range through
' BuildTimeSpanSubDetailText. Each finishes by assigning a fresh collection to
' TemplateDayInfoDetails, so the change notification fires. The formatters append the local time
' zone abbreviation looked up in TimeZones, so the machine's zone must be one of its keys. Setting
' IsSelected raises selection events for listeners, and setting AssetTimeSlots rebuilds the
' details from the new list.
Imports Tormevo.Model
Imports Tormevo.Framework.Collections
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Dynamic

''' <summary>
''' Represents a clinic day template time slot display object
''' </summary>
Public Class TemplateDayInfo
    Inherits ViewModelBase
#Region "   Class Members"
    ''' <summary>
    ''' Starts empty, so a view that binds to it, or a constructor that skips building (no
    ''' appointment slots), shows no rows rather than meeting Nothing.
    ''' </summary>
    Private m_TemplateDayInfoDetails As ObservableCollection(Of TemplateDayInfoDetail) = New ObservableCollection(Of TemplateDayInfoDetail)
    ''' <summary>
    ''' Starts empty so the asset-list constructor can add to it through the property getter without
    ''' replacing the list.
    ''' </summary>
    Private m_AssetTimeSlots As List(Of AssetTemplateTimeSlot) = New List(Of AssetTemplateTimeSlot)
    Private m_DayOfWeek As DayOfWeek
    ''' <summary>
    ''' Backing value for IsSelected.
    ''' </summary>
    Private m_IsSelected As Boolean = False

    ''' <summary>
    ''' Raised whenever IsSelected is set to True, passing this day so handlers know which day's
    ''' slots to show.
    ''' </summary>
    Public Event OnSelectedDayChanged(ByVal DayInfo As TemplateDayInfo)
    ''' <summary>
    ''' Raised whenever IsSelected is set to False.
    ''' </summary>
    Public Event OnDayUnSelected()
#End Region

#Region "   Constructors"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks>Default</remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks>Constructor for AppointmentTimeSlotsView definition</remarks>
    Public Sub New(ByVal AppointmentSlots As List(Of Model.AppointmentSlotTemplateTimeSlot))
        ' A Nothing or empty list leaves TemplateDayInfoDetails as the initial empty collection.
        If AppointmentSlots IsNot Nothing AndAlso AppointmentSlots.Any() Then
            Dim lDayDetails As New List(Of TemplateDayInfoDetail)
            ' This header sits at index 0; its sub-details are attached after the loop below.
            lDayDetails.Add(New TemplateDayInfoDetail() With { _
                            .Detail = "Appointment Types & Working Hours"})
            Dim lDetailSubDetails As New List(Of TemplateDayInfoSubDetail)()
            Dim lSortedList As New SortedList(Of String, Model.AppointmentSlotTemplateTimeSlot)
            Dim lOverbookingSortedList As New SortedList(Of String, Model.AppointmentSlotTemplateTimeSlot)
            For Each lSlot In AppointmentSlots
                ' Each slot is copied through CopyValuesTo into a new instance, and only the copy
                ' is formatted and kept.
                Dim lMemoryCopySlot As New Model.AppointmentSlotTemplateTimeSlot()
                lSlot.CopyValuesTo(lMemoryCopySlot)
                ' For times under a day, TimeSpan.ToString gives zero-padded hh:mm:ss, so the text
                ' order of keys follows start time and then end time, with the ID keeping keys
                ' distinct; for example start 09:00, end 12:00, ID 5 gives "09:00:00 - 12:00:00 -
                ' 5". SortedList.Add throws ArgumentException if two slots produce the same key.
                Dim lKey As String = lMemoryCopySlot.StartTime.ToString() & " - " & lMemoryCopySlot.EndTime.ToString() & " - " & lMemoryCopySlot.ID.ToString()
                ' Overbooking slots go to a separate list so they appear under their own heading
                ' after the regular ones.
                If (lSlot.IsOverbookingSlot = True) Then
                    lOverbookingSortedList.Add(lKey, lMemoryCopySlot)
                Else
                    lSortedList.Add(lKey, lMemoryCopySlot)
                End If
            Next

            ' SortedList enumerates in key order, so the lines come out by start time regardless
            ' of input order.
            For Each lSlotKeyValuePair In lSortedList
                Dim lSlot As Model.AppointmentSlotTemplateTimeSlot = lSlotKeyValuePair.Value
                Dim lSubDetail As New TemplateDayInfoSubDetail()
                ' Each line starts with the formatted range, e.g. "9:00 AM PST to 12:00 PM PST".
                lSubDetail.SubDetail = BuildTimeSpanSubDetailText(lSlot.StartTime, lSlot.EndTime, "to")

                ' Builds the capacity note. The concurrent count is shown only when set and
                ' positive. Open access is shown as a count, or as a percentage only when the
                ' count is not positive. Example: 3 concurrent and 2 OA slots give " (Concurrent -
                ' 3, OA - 2)"; no concurrent with 25 percent OA gives " (OA - 25%)"; neither gives
                ' no note.
                If lSlot.NumberOfConcurrentSlots IsNot Nothing AndAlso lSlot.NumberOfConcurrentSlots > 0 Then
                    If lSlot.NumberOfOpenAccessSlots IsNot Nothing AndAlso lSlot.NumberOfOpenAccessSlots > 0 Then
                        lSubDetail.SubDetail &= " (Concurrent - " & lSlot.NumberOfConcurrentSlots.ToString() & ", OA - " & lSlot.NumberOfOpenAccessSlots & ")"
                    ElseIf lSlot.PercentageOfOpenAccess IsNot Nothing AndAlso lSlot.PercentageOfOpenAccess > 0 Then
                        lSubDetail.SubDetail &= " (Concurrent - " & lSlot.NumberOfConcurrentSlots.ToString() & ", OA - " & lSlot.PercentageOfOpenAccess & "%)"
                    Else
                        lSubDetail.SubDetail &= " (Concurrent - " & lSlot.NumberOfConcurrentSlots.ToString() & ")"
                    End If
                Else
                    If lSlot.NumberOfOpenAccessSlots IsNot Nothing AndAlso lSlot.NumberOfOpenAccessSlots > 0 Then
                        lSubDetail.SubDetail &= " (OA - " & lSlot.NumberOfOpenAccessSlots & ")"
                    ElseIf lSlot.PercentageOfOpenAccess IsNot Nothing AndAlso lSlot.PercentageOfOpenAccess > 0 Then
                        lSubDetail.SubDetail &= " (OA - " & lSlot.PercentageOfOpenAccess & "%)"
                    End If
                End If

                ' Appointment type names are joined with ", " after a space; with no types the
                ' line ends in a trailing space.
                lSubDetail.SubDetail &= " " & String.Join(", ", lSlot.AppointmentTypes.Select(Function(x) x.AppointmentType.Name).ToList())
                lDetailSubDetails.Add(lSubDetail)
            Next

            ' Lines for non-overbooking slots go under the header at index 0.
            lDayDetails(0).SubDetails = New ObservableCollection(Of TemplateDayInfoSubDetail)(lDetailSubDetails)


            'Overbooking week slots
            If lOverbookingSortedList IsNot Nothing AndAlso lOverbookingSortedList.Any() Then
                ' The overbooking header is added only when at least one overbooking slot exists,
                ' and here it is always index 1.
                lDayDetails.Add(New TemplateDayInfoDetail() With { _
                            .Detail = "Overbooking Appointment Types & Working Hours"})
                lDetailSubDetails = New List(Of TemplateDayInfoSubDetail)()

                For Each lSlotKeyValuePair In lOverbookingSortedList
                    Dim lSlot As Model.AppointmentSlotTemplateTimeSlot = lSlotKeyValuePair.Value
                    Dim lSubDetail As New TemplateDayInfoSubDetail()
                    lSubDetail.SubDetail = BuildTimeSpanSubDetailText(lSlot.StartTime, lSlot.EndTime, "to")
                    ' Overbooking lines show only the overbooking slot count, not concurrent or
                    ' open access figures.
                    lSubDetail.SubDetail &= " (OB Slots - " & lSlot.NumberOfOverbookingSlots.ToString() & ")"
                    lSubDetail.SubDetail &= " " & String.Join(", ", lSlot.AppointmentTypes.Select(Function(x) x.AppointmentType.Name).ToList())
                    lDetailSubDetails.Add(lSubDetail)
                Next

                lDayDetails(1).SubDetails = New ObservableCollection(Of TemplateDayInfoSubDetail)(lDetailSubDetails)
            End If

            ' Assigning through the property raises the change notification for
            ' TemplateDayInfoDetails.
            Me.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(lDayDetails)

        End If
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks>Constructor for AppointmentSlots</remarks>
    Public Sub New(ByVal AppointmentSlots As List(Of Model.AppointmentSlotTemplateTimeSlot), ByVal AppointmentTemplate As AppointmentSlotTemplate)
        ' A Nothing or empty list leaves the details empty, and AppointmentTemplate is not read at
        ' all.
        If AppointmentSlots IsNot Nothing AndAlso AppointmentSlots.Count > 0 Then
            Dim lDayDetails As New List(Of TemplateDayInfoDetail)
            ' Records whether a staff heading was inserted, so the sub-details are later attached
            ' to the right index.
            Dim lstaffadded As Boolean = False
            ' A named staff member takes precedence over a generic staff role; either one becomes
            ' the first heading and pushes the appointment-types header to index 1.
            If AppointmentTemplate.WICStaff IsNot Nothing Then
                lDayDetails.Add(New TemplateDayInfoDetail() With {.Detail = AppointmentTemplate.WICStaff.Name})
                lstaffadded = True
            ElseIf AppointmentTemplate.GenericStaffRole IsNot Nothing Then
                lDayDetails.Add(New TemplateDayInfoDetail() With {.Detail = AppointmentTemplate.GenericStaffRole.Name})
                lstaffadded = True
            End If

            lDayDetails.Add(New TemplateDayInfoDetail() With {.Detail = "Appointment Types & Working Hours"})

            Dim lDetailSubDetails As New List(Of TemplateDayInfoSubDetail)
            Dim lSlots As New List(Of Model.AppointmentSlotTemplateTimeSlot)
            Dim lOverbookingSlots As New List(Of Model.AppointmentSlotTemplateTimeSlot)
            ' Unlike the single-argument overload, slots stay in input order here instead of being
            ' sorted.
            For Each lSlot In AppointmentSlots
                Dim lMemoryCopySlot As New Model.AppointmentSlotTemplateTimeSlot()
                lSlot.CopyValuesTo(lMemoryCopySlot)
                If (lSlot.IsOverbookingSlot = True) Then
                    lOverbookingSlots.Add(lMemoryCopySlot)
                Else
                    lSlots.Add(lMemoryCopySlot)
                End If
            Next

            For Each lSlot In lSlots
                Dim lSubDetail As New TemplateDayInfoSubDetail()
                lSubDetail.SubDetail = BuildTimeSpanSubDetailText(lSlot.StartTime, lSlot.EndTime, "to")

                ' Only open access is noted here, with a positive count winning over a percentage;
                ' concurrent counts are not shown.
                If lSlot.NumberOfOpenAccessSlots IsNot Nothing AndAlso lSlot.NumberOfOpenAccessSlots > 0 Then
                    lSubDetail.SubDetail &= " (OA - " & lSlot.NumberOfOpenAccessSlots & ")"
                ElseIf lSlot.PercentageOfOpenAccess IsNot Nothing AndAlso lSlot.PercentageOfOpenAccess > 0 Then
                    lSubDetail.SubDetail &= " (OA - " & lSlot.PercentageOfOpenAccess & "%)"
                End If

                lSubDetail.SubDetail &= " " & String.Join(", ", lSlot.AppointmentTypes.Select(Function(x) x.AppointmentType.Name).ToList())
                lDetailSubDetails.Add(lSubDetail)
            Next

            ' The appointment-types header is at index 1 after a staff heading, otherwise at index
            ' 0.
            If lstaffadded Then
                lDayDetails(1).SubDetails = New ObservableCollection(Of TemplateDayInfoSubDetail)(lDetailSubDetails)
            Else
                lDayDetails(0).SubDetails = New ObservableCollection(Of TemplateDayInfoSubDetail)(lDetailSubDetails)
            End If

            'Overbooking week slots
            If lOverbookingSlots IsNot Nothing AndAlso lOverbookingSlots.Count > 0 Then
                ' The overbooking heading is built separately and appended last, so its position
                ' does not depend on whether a staff heading exists.
                Dim LOverbookingDayDetails As New TemplateDayInfoDetail() With { _
                           .Detail = "Overbooking Appointment Types & Working Hours"}
                lDetailSubDetails = New List(Of TemplateDayInfoSubDetail)()

                For Each lSlot In lOverbookingSlots
                    Dim lSubDetail As New TemplateDayInfoSubDetail()
                    lSubDetail.SubDetail = BuildTimeSpanSubDetailText(lSlot.StartTime, lSlot.EndTime, "to")
                    lSubDetail.SubDetail &= " (OB Slots - " & lSlot.NumberOfOverbookingSlots.ToString() & ")"
                    lSubDetail.SubDetail &= " " & String.Join(", ", lSlot.AppointmentTypes.Select(Function(x) x.AppointmentType.Name).ToList())
                    lDetailSubDetails.Add(lSubDetail)
                Next
                LOverbookingDayDetails.SubDetails = New ObservableCollection(Of TemplateDayInfoSubDetail)(lDetailSubDetails)
                lDayDetails.Add(LOverbookingDayDetails)
            End If

            Me.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(lDayDetails)
        End If
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks>Constructor for AssetTimeSlots</remarks>
    Public Sub New(ByVal AssetTimeSlots As List(Of AssetTemplateTimeSlot))
        ' Adds to the list returned by the getter, so the AssetTimeSlots setter and its rebuild do
        ' not run; the details are built below instead.
        For Each lSlot In AssetTimeSlots
            Me.AssetTimeSlots.Add(lSlot)
        Next

        Dim lDetailSubDetails As New List(Of TemplateDayInfoSubDetail)

        For Each lSlot In AssetTimeSlots
            ' Slots missing a start or end time stay in AssetTimeSlots but produce no line.
            If lSlot.StartTime IsNot Nothing AndAlso lSlot.EndTime IsNot Nothing Then
                Dim lSubDetail As New TemplateDayInfoSubDetail()
                ' Uses the string overload, so the slot's StartTimeString and EndTimeString appear
                ' as given, with the zone appended to each and "-" between.
                lSubDetail.SubDetail = BuildTimeSpanSubDetailText(lSlot.StartTimeString, lSlot.EndTimeString, "-")
                lDetailSubDetails.Add(lSubDetail)
            End If
        Next

        Dim lDayDetails As New List(Of TemplateDayInfoDetail)
        ' A single detail with no heading text holds every line.
        lDayDetails.Add(New TemplateDayInfoDetail() With { _
                        .SubDetails = New ObservableCollection(Of TemplateDayInfoSubDetail)(lDetailSubDetails)})

        Me.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(lDayDetails)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks>Constructor for AssetTimeSlots</remarks>
    Public Sub New(ByVal AssetTimeSlots As List(Of AssetTemplateTimeSlot), ByVal Assets As List(Of AssetTemplateAsset))
        ' Assigns the field directly, so the caller's list object is the one held and the setter's
        ' rebuild is skipped.
        m_AssetTimeSlots = AssetTimeSlots
        Dim lDetailSubDetail As New TemplateDayInfoSubDetail()
        Dim lDetailSubDetails As New List(Of TemplateDayInfoSubDetail)
        Dim lAssets As String
        If lDetailSubDetail IsNot Nothing AndAlso lDetailSubDetail.SubDetail IsNot Nothing Then
            lAssets = String.Join(", ", Assets.Select(Function(x) x.Asset.Name).ToList())
            lDetailSubDetail.SubDetail += lAssets
        End If


        ' All ranges are appended to one sub-detail, each preceded by a space, so the assets entry
        ' reads as one run of text rather than one line per slot.
        For Each lSlot In AssetTimeSlots
            If lSlot.StartTime IsNot Nothing AndAlso lSlot.EndTime IsNot Nothing Then
                lDetailSubDetail.SubDetail &= " " & BuildTimeSpanSubDetailText(lSlot.StartTimeString, lSlot.EndTimeString, "-")
            End If
        Next
        lDetailSubDetails.Add(lDetailSubDetail)
        Dim lDayDetails As New List(Of TemplateDayInfoDetail)
        ' Shown under the single heading "Assets".
        lDayDetails.Add(New TemplateDayInfoDetail() With { _
                        .Detail = "Assets", _
                        .SubDetails = New ObservableCollection(Of TemplateDayInfoSubDetail)(lDetailSubDetails)})
        Me.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(lDayDetails)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks>Constructor for ClinicHoursTemplateTimeSlot</remarks>
    Public Sub New(ByVal ClinicHoursTemplateTimeSlot As List(Of ClinicHoursTemplateTimeSlot))
        Dim lDayDetails As New List(Of TemplateDayInfoDetail)
        ' One "Working Hours" heading holds a line per clinic-hours slot, in input order.
        lDayDetails.Add(New TemplateDayInfoDetail() With {.Detail = "Working Hours"})
        Dim lDetailSubDetails As New List(Of TemplateDayInfoSubDetail)
        Dim lSlots As New List(Of Model.AppointmentSlotTemplateTimeSlot)
        Dim lOverbookingSlots As New List(Of Model.AppointmentSlotTemplateTimeSlot)
        For Each lSlot As ClinicHoursTemplateTimeSlot In ClinicHoursTemplateTimeSlot
            Dim lSubDetail As New TemplateDayInfoSubDetail()
            lSubDetail.SubDetail = BuildTimeSpanSubDetailText(lSlot.StartTime, lSlot.EndTime, "to")
            lDetailSubDetails.Add(lSubDetail)
        Next

        lDayDetails(0).SubDetails = New ObservableCollection(Of TemplateDayInfoSubDetail)(lDetailSubDetails)
        ' With no slots, the heading text becomes a single space, so the day shows a blank heading
        ' instead of "Working Hours" over nothing.
        If lDayDetails(0).SubDetails.Count = 0 Then
            lDayDetails(0).Detail = " "
        End If
        Me.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(lDayDetails)
    End Sub

    ''' <summary>
    ''' Each nutrition class slot becomes its own detail headed by the topic subject, holding one
    ''' line with subject, time range and capacity. For example, subject "Topic", 10:00 to 11:00 and
    ''' capacity 12 give "Topic 10:00 AM EST - 11:00 AM EST (12)".
    ''' </summary>
    Sub New(ByVal NutritionEducationClassSlots As List(Of NutritionEducationClassTemplateTimeSlot))
        Dim lDayDetails As New List(Of TemplateDayInfoDetail)
        For Each lSlot As NutritionEducationClassTemplateTimeSlot In NutritionEducationClassSlots
            Dim lSubDetail As New TemplateDayInfoDetail()
            Dim lSubDetailChild As New TemplateDayInfoSubDetail()
            Dim lSubDetailChilds As New List(Of TemplateDayInfoSubDetail)
            lSubDetail.Detail = lSlot.NutritionEducationTopic.Subject
            lSubDetailChild.SubDetail = lSlot.NutritionEducationTopic.Subject & " " & BuildTimeSpanSubDetailText(lSlot.StartTime, lSlot.EndTime, "-") & " (" & lSlot.Capacity & ")"
            lSubDetailChilds.Add(lSubDetailChild)
            lSubDetail.SubDetails = New ObservableCollection(Of TemplateDayInfoSubDetail)(lSubDetailChilds)
            lDayDetails.Add(lSubDetail)

        Next
        Me.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(lDayDetails)
    End Sub
    ''' <summary>
    ''' Creates one unheaded detail per asset slot, each holding a single time-range line. Unlike
    ''' the other asset overloads, no slot is skipped for missing times and AssetTimeSlots is not
    ''' filled.
    ''' </summary>
    Sub New(ByVal AssetTemplateTimeSlots As List(Of Tormevo.Model.AssetTemplateTimeSlot))
        Dim lDayDetails As New List(Of TemplateDayInfoDetail)
        Dim lDetailSubDetails As New List(Of TemplateDayInfoSubDetail)
        For Each lSlot As Tormevo.Model.AssetTemplateTimeSlot In AssetTemplateTimeSlots
            Dim lSubDetail As New TemplateDayInfoDetail()
            lDetailSubDetails = New List(Of TemplateDayInfoSubDetail)
            lDetailSubDetails.Add(New TemplateDayInfoSubDetail() With {.SubDetail = BuildTimeSpanSubDetailText(lSlot.StartTime, lSlot.EndTime, "-")})
            lSubDetail.SubDetails = New ObservableCollection(Of TemplateDayInfoSubDetail)(lDetailSubDetails)
            lDayDetails.Add(lSubDetail)
        Next
        Me.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(lDayDetails)
    End Sub

#End Region

#Region "   Properties"
    ''' <summary>
    ''' Gets or sets the IsSelected flag property
    ''' </summary>
    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal value As Boolean)
            ' The events fire on every assignment, even when the value is unchanged, and before
            ' the IsSelected change notification.
            m_IsSelected = value
            If value Then
                'In case of selected day change the associated slots
                RaiseEvent OnSelectedDayChanged(Me)
            Else
                'In case of UnSelected day change the associated slots
                RaiseEvent OnDayUnSelected()
            End If
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the DayOfWeek property
    ''' </summary>
    Public Property DayOfWeek() As DayOfWeek
        Get
            Return m_DayOfWeek
        End Get
        Set(ByVal value As DayOfWeek)
            m_DayOfWeek = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the TemplateDayInfoDetails property
    ''' </summary>
    Public Property TemplateDayInfoDetails() As ObservableCollection(Of TemplateDayInfoDetail)
        Get
            Return m_TemplateDayInfoDetails
        End Get
        Set(ByVal value As ObservableCollection(Of TemplateDayInfoDetail))
            ' Constructors and the AssetTimeSlots setter replace the whole collection rather than
            ' editing it, so this notification is what tells bound views to refresh.
            m_TemplateDayInfoDetails = value
            RaisePropertyChanged("TemplateDayInfoDetails")
        End Set
    End Property

    Private m_TimeZones As Dictionary(Of String, String)

    Public ReadOnly Property TimeZones As Dictionary(Of String, String)
        Get
            ' Built on first access and then reused for this instance. The keys are Windows time
            ' zone IDs as returned by TimeZoneInfo.Id, each mapped to a short standard-time
            ' abbreviation.
            If m_TimeZones Is Nothing Then
                m_TimeZones = New Dictionary(Of String, String)
                m_TimeZones.Add("Hawaiian Standard Time", "HST")
                m_TimeZones.Add("Alaskan Standard Time", "AKST")
                m_TimeZones.Add("Pacific Standard Time", "PST")
                m_TimeZones.Add("Mountain Standard Time", "MST")
                m_TimeZones.Add("Central Standard Time", "CST")
                m_TimeZones.Add("Eastern Standard Time", "EST")
                m_TimeZones.Add("Atlantic Standard Time", "AST")

            End If
            Return m_TimeZones
        End Get
    End Property

    Private ReadOnly Property CurrentTimeZone As String
        Get
            ' The dictionary indexer throws KeyNotFoundException when the local zone ID is not one
            ' of the seven keys, so every formatted range depends on the machine being in one of
            ' those zones. The abbreviation does not vary with the date being shown.
            Return TimeZones(TimeZoneInfo.Local.Id)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the AssetTimeSlots property
    ''' </summary>
    Public Property AssetTimeSlots() As List(Of AssetTemplateTimeSlot)
        Get
            Return m_AssetTimeSlots
        End Get
        Set(ByVal value As List(Of AssetTemplateTimeSlot))
            ' Rebuilds the same single unheaded detail as the asset-list constructor, skipping
            ' slots without both times; a Nothing value throws once the loop starts.
            m_AssetTimeSlots = value
            Dim lDetailSubDetails As New List(Of TemplateDayInfoSubDetail)
            For Each lSlot In m_AssetTimeSlots
                If lSlot.StartTime IsNot Nothing AndAlso lSlot.EndTime IsNot Nothing Then
                    Dim lSubDetail As New TemplateDayInfoSubDetail()
                    lSubDetail.SubDetail = BuildTimeSpanSubDetailText(lSlot.StartTimeString, lSlot.EndTimeString, "-")
                    lDetailSubDetails.Add(lSubDetail)
                End If
            Next

            Dim lDayDetails As New List(Of TemplateDayInfoDetail)
            lDayDetails.Add(New TemplateDayInfoDetail() With { _
                            .SubDetails = New ObservableCollection(Of TemplateDayInfoSubDetail)(lDetailSubDetails)})

            Me.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(lDayDetails)
            ' Raised after the TemplateDayInfoDetails notification, by which point the details
            ' already match the new list.
            RaisePropertyChanged()
        End Set
    End Property

#End Region

#Region "   Methods"

    ''' <summary>
    ''' Adds each TimeSpan to DateTime's default value, midnight of 1 January 0001, and formats only
    ''' the time part with the current culture's short time pattern. For example, 09:30 and 17:00
    ''' with "to", in an en-US culture under Pacific Standard Time, give "9:30 AM PST to 5:00 PM
    ''' PST". A span of a day or more wraps to its time of day, and a negative span throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Function BuildTimeSpanSubDetailText(ByVal StartTime As TimeSpan, ByVal EndTime As TimeSpan, ByVal SeperationText As String) As String
        Return String.Format("{0} {1} {2} {3} {4}", New DateTime().Add(StartTime).ToShortTimeString(), CurrentTimeZone, SeperationText, New DateTime().Add(EndTime).ToShortTimeString(), CurrentTimeZone)
    End Function

    ''' <summary>
    ''' Inserts the given strings unchanged, so their format is whatever the caller supplies; only
    ''' the zone abbreviation and separator are added. For example, "08:00" and "12:00" with "-"
    ''' under EST give "08:00 EST - 12:00 EST".
    ''' </summary>
    Private Function BuildTimeSpanSubDetailText(ByVal StartTime As String, ByVal EndTime As String, ByVal SeperationText As String) As String
        Return String.Format("{0} {1} {2} {3} {4}", StartTime, CurrentTimeZone, SeperationText, EndTime, CurrentTimeZone)
    End Function
#End Region

End Class
