' Defines the view-model data types for local agency and clinic monitoring screens, and the event
' types they publish. ClinicMonitoring wraps one clinic monitoring model and passes each base
' property through to it, tidying empty input on the way. The other classes are row or display
' types: some extend model classes with extra display fields and some stand alone. Changes are
' signalled through EventAggregatorservice.EventService rather than property notifications. Each
' publish in this file sends the payload True, so subscribers learn only that something changed
' and must read the current values themselves. The schedule-date setters publish before storing
' the new value, while EmployeeList.IsSelected and MonitoringTasks.IsScheduled store first and
' then publish.
Imports Tormevo.Framework
Imports Microsoft.Practices.Composite.Presentation.Events

Partial Public Class LocalAgencyMonitoring
    Inherits ViewModelBase

    ''' <summary>
    ''' These delegate types take no arguments, so a handler bound to one gets no information about
    ''' which value changed or what it became.
    ''' </summary>
    Public Delegate Sub IsSelectAllChangedEventHandler()
    Public Delegate Sub SelectedClinicChangedEventHandler()
    Public Delegate Sub SelectedFiscalYearChangedEventHandler()
    Public Delegate Sub SelectedFunctionalAreaChangedEventHandler()
    Public Delegate Sub SelectedLocalAgencyChangedEventHandler()
    Public Delegate Sub SelectedMonitoringTaskChangedEventHandler()

End Class

''' <summary>
''' This view model wraps one Tormevo.Model.ClinicMonitoring. Schedule and on-site or self
''' monitoring changes are reported through EventAggregatorservice.EventService. The setters
''' themselves raise no property change notification.
''' </summary>
Public Class ClinicMonitoring
    Inherits ViewModelBase
    ''' <summary>
    ''' Created by the field initializer, so an instance made with the parameterless constructor
    ''' already has a model to read and write; the other constructor replaces it.
    ''' </summary>
    Private m_ClinicMonitoringModel As Tormevo.Model.ClinicMonitoring = New Tormevo.Model.ClinicMonitoring()

#Region "Constructors"
    ''' <summary>
    ''' Relies on the field initializer for the wrapped model, so every property works right after
    ''' construction.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Overwrites the default model created by the field initializer, so all later reads and writes
    ''' go to the supplied model.
    ''' </summary>
    Public Sub New(ByVal ClinicMonitoringModel As Tormevo.Model.ClinicMonitoring)
        m_ClinicMonitoringModel = ClinicMonitoringModel
    End Sub

#End Region

#Region "Base Properties"
    ''' <summary>
    ''' This and the other integer keys below pass straight through to the model with no checks, so
    ''' zero or negative values are stored as given.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_ClinicMonitoringModel.ID
        End Get
        Set(ByVal value As Integer)
            m_ClinicMonitoringModel.ID = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable date setters in this class branch on HasValue: a value is written unwrapped, and an
    ''' empty value is written as Nothing.
    ''' </summary>
    Public Property MonitoringStartDate() As Nullable(Of Date)
        Get
            Return m_ClinicMonitoringModel.MonitoringStartDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            If value.HasValue Then
                m_ClinicMonitoringModel.MonitoringStartDate = value.Value
            Else
                m_ClinicMonitoringModel.MonitoringStartDate = Nothing
            End If
        End Set
    End Property

    Public Property LocalAgencyMonitoringID() As Integer
        Get
            Return m_ClinicMonitoringModel.LocalAgencyMonitoringID
        End Get
        Set(ByVal value As Integer)
            m_ClinicMonitoringModel.LocalAgencyMonitoringID = value
        End Set
    End Property

    Public Property ClinicID() As Integer
        Get
            Return m_ClinicMonitoringModel.ClinicID
        End Get
        Set(ByVal value As Integer)
            m_ClinicMonitoringModel.ClinicID = value
        End Set
    End Property
    Public Property LocalAgencyID() As Integer
        Get
            Return m_ClinicMonitoringModel.LocalAgencyID
        End Get
        Set(ByVal value As Integer)
            m_ClinicMonitoringModel.LocalAgencyID = value
        End Set
    End Property

    ''' <summary>
    ''' The time setters pass the nullable value through unchanged and write Nothing when it is
    ''' empty, so the model gets the same result either way.
    ''' </summary>
    Public Property MonitoringStartTime() As Nullable(Of TimeSpan)
        Get
            Return m_ClinicMonitoringModel.MonitoringStartTime
        End Get
        Set(ByVal value As Nullable(Of TimeSpan))
            If value.HasValue Then
                m_ClinicMonitoringModel.MonitoringStartTime = value
            Else
                m_ClinicMonitoringModel.MonitoringStartTime = Nothing
            End If
        End Set
    End Property

    Public Property MonitoringEndDate() As Nullable(Of Date)
        Get
            Return m_ClinicMonitoringModel.MonitoringEndDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            If value.HasValue Then
                m_ClinicMonitoringModel.MonitoringEndDate = value.Value
            Else
                m_ClinicMonitoringModel.MonitoringEndDate = Nothing
            End If
        End Set
    End Property

    Public Property MonitoringEndTime() As Nullable(Of TimeSpan)
        Get
            Return m_ClinicMonitoringModel.MonitoringEndTime
        End Get
        Set(ByVal value As Nullable(Of TimeSpan))
            If value.HasValue Then
                m_ClinicMonitoringModel.MonitoringEndTime = value
            Else
                m_ClinicMonitoringModel.MonitoringEndTime = Nothing
            End If
        End Set
    End Property

    Public Property ScheduledStartDate() As Nullable(Of Date)
        Get
            Return m_ClinicMonitoringModel.ScheduledStartDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            If value.HasValue Then
                If m_ClinicMonitoringModel.ScheduledStartDate.HasValue Then
                    If m_ClinicMonitoringModel.ScheduledStartDate.Value <> value.Value Then
                        ' The event fires before the model assignment below stores the new date,
                        ' so a subscriber that runs synchronously on the publishing thread and
                        ' reads ScheduledStartDate still sees the previous date. It fires when
                        ' a date replaces a different date or an empty one. Assigning the same
                        ' date again, or clearing it to Nothing, publishes nothing.
                        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.ScheduledStartDateChanged).Publish(True)
                    End If
                Else
                    EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.ScheduledStartDateChanged).Publish(True)
                End If
                ' Reached on both the publishing and the non-publishing paths, so an equal date is
                ' still written back to the model.
                m_ClinicMonitoringModel.ScheduledStartDate = value.Value
            Else
                ' Clearing the date writes Nothing to the model without publishing
                ' ScheduledStartDateChanged, so subscribers are not told that the schedule was
                ' removed.
                m_ClinicMonitoringModel.ScheduledStartDate = Nothing
            End If
        End Set
    End Property

    Public Property ScheduledStartTime() As Nullable(Of TimeSpan)
        Get
            Return m_ClinicMonitoringModel.ScheduledStartTime
        End Get
        Set(ByVal value As Nullable(Of TimeSpan))
            If value.HasValue Then
                m_ClinicMonitoringModel.ScheduledStartTime = value
            Else
                m_ClinicMonitoringModel.ScheduledStartTime = Nothing
            End If
        End Set
    End Property

    Public Property ScheduledEndDate() As Nullable(Of Date)
        Get
            Return m_ClinicMonitoringModel.ScheduledEndDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            If value.HasValue Then
                If m_ClinicMonitoringModel.ScheduledEndDate.HasValue Then
                    If m_ClinicMonitoringModel.ScheduledEndDate.Value <> value.Value Then
                        ' Same rules as ScheduledStartDate. Publishing happens before the
                        ' model assignment below, only on a real change or a first value, and
                        ' never when the date is cleared.
                        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.ScheduledEndDateChanged).Publish(True)
                    End If
                Else
                    EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.ScheduledEndDateChanged).Publish(True)
                End If
                ' As for the start date, the model is written after any publish, so the new end
                ' date is visible only once the event has been handled.
                m_ClinicMonitoringModel.ScheduledEndDate = value.Value
            Else
                m_ClinicMonitoringModel.ScheduledEndDate = Nothing
            End If
        End Set
    End Property

    Public Property ScheduledEndTime() As Nullable(Of TimeSpan)
        Get
            Return m_ClinicMonitoringModel.ScheduledEndTime
        End Get
        Set(ByVal value As Nullable(Of TimeSpan))
            If value.HasValue Then
                m_ClinicMonitoringModel.ScheduledEndTime = value
            Else
                m_ClinicMonitoringModel.ScheduledEndTime = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' The range dates publish no event, unlike the scheduled dates, so changing them alone
    ''' triggers no subscriber refresh.
    ''' </summary>
    Public Property MonitoringStartRange() As Nullable(Of Date)
        Get
            Return m_ClinicMonitoringModel.MonitoringStartRange
        End Get
        Set(ByVal value As Nullable(Of Date))
            If value.HasValue Then
                m_ClinicMonitoringModel.MonitoringStartRange = value.Value
            Else
                m_ClinicMonitoringModel.MonitoringStartRange = Nothing
            End If
        End Set
    End Property

    Public Property MonitoringEndRange() As Nullable(Of Date)
        Get
            Return m_ClinicMonitoringModel.MonitoringEndRange
        End Get
        Set(ByVal value As Nullable(Of Date))
            If value.HasValue Then
                m_ClinicMonitoringModel.MonitoringEndRange = value.Value
            Else
                m_ClinicMonitoringModel.MonitoringEndRange = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing is turned into an empty string, so this setter never stores Nothing; for example,
    ''' clearing a notes box bound here stores "".
    ''' </summary>
    Public Property GeneralNotes() As String
        Get
            Return m_ClinicMonitoringModel.GeneralNotes
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                m_ClinicMonitoringModel.GeneralNotes = value
            Else
                m_ClinicMonitoringModel.GeneralNotes = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter wraps the model's value in a Nullable(Of Boolean) for binding, although the
    ''' setter never stores an empty value.
    ''' </summary>
    Public Property IsOnSiteMonitoring() As Nullable(Of Boolean)
        Get
            Dim returnValue As Nullable(Of Boolean)
            returnValue = m_ClinicMonitoringModel.IsOnSiteMonitoring
            Return returnValue
        End Get
        Set(ByVal value As Nullable(Of Boolean))
            ' Setting True clears IsSelfMonitoring, so the two flags are not both True after
            ' either setter runs with True. Setting False leaves the other flag unchanged, so both
            ' can end up False.
            If value.HasValue Then
                m_ClinicMonitoringModel.IsOnSiteMonitoring = value.Value
                If m_ClinicMonitoringModel.IsOnSiteMonitoring = True Then
                    m_ClinicMonitoringModel.IsSelfMonitoring = False
                End If
                ' This publishes on every non-empty assignment, even when the value is the same or
                ' False. For example, if self monitoring is True and on-site is set to True, self
                ' becomes False, on-site becomes True, and one OnSiteSelfChanged is published
                ' after both are stored.
                EventAggregatorservice.EventService.GetEvent(Of OnSiteSelfChanged).Publish(True)
            Else
                ' An empty value is stored as False and publishes nothing, and IsSelfMonitoring
                ' keeps its current value.
                m_ClinicMonitoringModel.IsOnSiteMonitoring = False
            End If
        End Set
    End Property

    Public Property IsSelfMonitoring() As Nullable(Of Boolean)
        Get
            Dim returnValue As Nullable(Of Boolean)
            returnValue = m_ClinicMonitoringModel.IsSelfMonitoring
            Return returnValue
        End Get
        Set(ByVal value As Nullable(Of Boolean))
            If value.HasValue Then
                ' This mirrors IsOnSiteMonitoring: True here clears IsOnSiteMonitoring before the
                ' event, so subscribers see the final pair of flags.
                m_ClinicMonitoringModel.IsSelfMonitoring = value.Value
                If m_ClinicMonitoringModel.IsSelfMonitoring = True Then
                    m_ClinicMonitoringModel.IsOnSiteMonitoring = False
                End If
                EventAggregatorservice.EventService.GetEvent(Of OnSiteSelfChanged).Publish(True)
            Else
                ' Clearing stores False without publishing OnSiteSelfChanged, unlike an explicit
                ' False, which does publish.
                m_ClinicMonitoringModel.IsSelfMonitoring = False
            End If
        End Set
    End Property

    Public Property IsCommunication() As Nullable(Of Boolean)
        Get
            Dim returnValue As Nullable(Of Boolean)
            returnValue = m_ClinicMonitoringModel.IsCommunication
            Return returnValue
        End Get
        Set(ByVal value As Nullable(Of Boolean))
            ' An empty value is stored as False, so a cleared value reads back as False and never
            ' as empty after this setter runs.
            If value.HasValue Then
                m_ClinicMonitoringModel.IsCommunication = value.Value
            Else
                m_ClinicMonitoringModel.IsCommunication = False
            End If
        End Set
    End Property

    Public Property IsSchedule() As Nullable(Of Boolean)
        Get
            Dim returnValue As Nullable(Of Boolean)
            returnValue = m_ClinicMonitoringModel.IsSchedule
            Return returnValue
        End Get
        Set(ByVal value As Nullable(Of Boolean))
            ' Same handling as IsCommunication: an empty value becomes False, and no event is
            ' published in either branch.
            If value.HasValue Then
                m_ClinicMonitoringModel.IsSchedule = value.Value
            Else
                m_ClinicMonitoringModel.IsSchedule = False
            End If
        End Set
    End Property

    Public Property MonitoringStatus() As String
        Get
            Return m_ClinicMonitoringModel.MonitoringStatus
        End Get
        Set(ByVal value As String)
            ' As with GeneralNotes, Nothing becomes an empty string before it reaches the model.
            If value IsNot Nothing Then
                m_ClinicMonitoringModel.MonitoringStatus = value
            Else
                m_ClinicMonitoringModel.MonitoringStatus = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the model field itself, which holds the values set through the base properties
    ''' above. CanSchedule and the properties that follow it live only on this view model and are
    ''' not part of the returned model.
    ''' </summary>
    Public ReadOnly Property ClinicMonitoringModel() As Tormevo.Model.ClinicMonitoring
        Get
            Return m_ClinicMonitoringModel
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The fields from here on are per-row display and permission state, separate from the wrapped
    ''' model. Setting them publishes no event and sends no notification.
    ''' </summary>
    Private m_CanSchedule As Boolean

    Public Property CanSchedule As Boolean
        Get
            Return m_CanSchedule
        End Get
        Set(ByVal value As Boolean)
            m_CanSchedule = value
        End Set
    End Property

    ''' <summary>
    ''' CanEdit only stores a flag; no other member of this class reads it or checks it.
    ''' </summary>
    Private m_CanEdit As Boolean
    Public Property CanEdit As Boolean
        Get
            Return m_CanEdit
        End Get
        Set(ByVal value As Boolean)
            m_CanEdit = value
        End Set
    End Property

    Private m_CanDelete As Boolean
    Public Property CanDelete As Boolean
        Get
            Return m_CanDelete
        End Get
        Set(ByVal value As Boolean)
            m_CanDelete = value
        End Set
    End Property

    ''' <summary>
    ''' The tooltip text is stored as given, and nothing here keeps it in step with CanDelete.
    ''' </summary>
    Private m_DeleteToolTip As String
    Public Property DeleteToolTip As String
        Get
            Return m_DeleteToolTip
        End Get
        Set(ByVal value As String)
            m_DeleteToolTip = value
        End Set
    End Property

    ''' <summary>
    ''' This is a single string that is filled from outside this class; the class does not derive
    ''' it.
    ''' </summary>
    Private m_LocalAgencyOrClinic As String
    Public Property LocalAgencyOrClinic() As String
        Get
            Return m_LocalAgencyOrClinic
        End Get
        Set(ByVal value As String)
            m_LocalAgencyOrClinic = value
        End Set
    End Property

    Private m_ClinicName As String
    Public Property ClinicName() As String
        Get
            Return m_ClinicName
        End Get
        Set(ByVal value As String)
            m_ClinicName = value
        End Set
    End Property

    ''' <summary>
    ''' The fiscal year is held as text, so comparing or sorting it here follows string order, not
    ''' numeric order.
    ''' </summary>
    Private m_FFY As String
    Public Property FFY() As String
        Get
            Return m_FFY
        End Get
        Set(ByVal value As String)
            m_FFY = value
        End Set
    End Property

End Class

''' <summary>
''' Extends the local agency monitoring model with display-only fields, so a list row carries the
''' model's own members plus these names.
''' </summary>
Public Class LocalAgencyMonitoringList
    Inherits Tormevo.Model.LocalAgencyMonitoring
    Private m_LocalAgencyName As String
    Public Property LocalAgencyName() As String
        Get
            Return m_LocalAgencyName
        End Get
        Set(ByVal value As String)
            m_LocalAgencyName = value
        End Set
    End Property

    ''' <summary>
    ''' The type ID and its display text are independent fields; setting one does not update the
    ''' other.
    ''' </summary>
    Private m_MonitoringTypeID As Integer
    Public Property MonitoringTypeID() As Integer
        Get
            Return m_MonitoringTypeID
        End Get
        Set(ByVal value As Integer)
            m_MonitoringTypeID = value
        End Set
    End Property


    Private m_MonitoringType As String
    Public Property MonitoringType() As String
        Get
            Return m_MonitoringType
        End Get
        Set(ByVal value As String)
            m_MonitoringType = value
        End Set
    End Property
End Class

''' <summary>
''' A plain row type that inherits nothing; a self-monitoring schedule is represented only by the
''' Boolean flag below.
''' </summary>
Public Class LocalAgencySelfMonitorList

    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Private m_LocalAgencyName As String
    Public Property LocalAgencyName() As String
        Get
            Return m_LocalAgencyName
        End Get
        Set(ByVal value As String)
            m_LocalAgencyName = value
        End Set
    End Property

    Private m_IsSelfMonitorScheduled As Boolean
    Public Property IsSelfMonitorScheduled() As Boolean
        Get
            Return m_IsSelfMonitorScheduled
        End Get
        Set(ByVal value As Boolean)
            m_IsSelfMonitorScheduled = value
        End Set
    End Property
End Class

''' <summary>
''' Adds display fields to the functional-area link model. The counts and dates are kept as strings,
''' so no arithmetic or date comparison happens in this class.
''' </summary>
Public Class FunctionalAreas
    Inherits Tormevo.Model.ClinicMonitoringToMonitoringFunctionalArea
    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Private m_IsMonitor As Boolean
    Public Property IsMonitor() As Boolean
        Get
            Return m_IsMonitor
        End Get
        Set(ByVal value As Boolean)
            m_IsMonitor = value
        End Set
    End Property

    ''' <summary>
    ''' Both task counts are strings, so any completed-of-total figure must be parsed elsewhere
    ''' before it can be compared.
    ''' </summary>
    Private m_MonitoringTasksCount As String
    Public Property MonitoringTasksCount() As String
        Get
            Return m_MonitoringTasksCount
        End Get
        Set(ByVal value As String)
            m_MonitoringTasksCount = value
        End Set
    End Property

    Private m_MonitoringTasksCompletedCount As String
    Public Property MonitoringTasksCompletedCount() As String
        Get
            Return m_MonitoringTasksCompletedCount
        End Get
        Set(ByVal value As String)
            m_MonitoringTasksCompletedCount = value
        End Set
    End Property


    ''' <summary>
    ''' The follow-up and completed dates are free text, so an empty string and Nothing are both
    ''' possible and are not told apart here.
    ''' </summary>
    Private m_FollowUpDate As String
    Public Property FollowUpDate() As String
        Get
            Return m_FollowUpDate
        End Get
        Set(ByVal value As String)
            m_FollowUpDate = value
        End Set
    End Property

    Private m_CompletedDate As String
    Public Property CompletedDate() As String
        Get
            Return m_CompletedDate
        End Get
        Set(ByVal value As String)
            m_CompletedDate = value
        End Set
    End Property

    Private m_Status As String
    Public Property Status() As String
        Get
            Return m_Status
        End Get
        Set(ByVal value As String)
            m_Status = value
        End Set
    End Property

End Class

''' <summary>
''' An employee row whose selection is reported through the shared event aggregator.
''' </summary>
Public Class EmployeeList

    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property
    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
    Private m_StaffID As Integer
    Public Property StaffID() As Integer
        Get
            Return m_StaffID
        End Get
        Set(ByVal value As Integer)
            m_StaffID = value
        End Set
    End Property

    Public Event MonitoringTeamChanged()
    Private m_IsSelected As Boolean
    ''' <summary>
    ''' This setter compares the new value with the current one through the property, so assigning
    ''' the same value does nothing.
    ''' </summary>
    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.IsSelected Then
                ' The value is stored before publishing, so a subscriber that reads IsSelected
                ' during the event sees the new value.
                m_IsSelected = value
                ' This fires once per real change. For example, False to True publishes once, and
                ' a second True publishes nothing. A subscriber must scan the list itself to find
                ' out which employee changed.
                EventAggregatorservice.EventService.GetEvent(Of EmployeeListChanged).Publish(True)
            End If
        End Set
    End Property

End Class

''' <summary>
''' Extends the task link model with scheduling state and display text for one task inside a
''' functional area.
''' </summary>
Public Class MonitoringTasks
    Inherits Tormevo.Model.ClinicMonitoringToMonitoringFunctionalAreaToClinicMonitoringTask

    Private m_IsScheduled As Boolean
    Public Property IsScheduled() As Boolean
        Get
            Return m_IsScheduled
        End Get
        Set(ByVal value As Boolean)
            ' This follows the same change-only rule as EmployeeList.IsSelected, so assigning an
            ' equal value publishes no TaskListChanged.
            If value <> IsScheduled Then
                m_IsScheduled = value
                ' Because this runs after the field is updated, a subscriber that recounts
                ' scheduled tasks includes this one.
                EventAggregatorservice.EventService.GetEvent(Of TaskListChanged).Publish(True)
            End If
        End Set
    End Property

    Private m_TaskName As String
    Public Property TaskName() As String
        Get
            Return m_TaskName
        End Get
        Set(ByVal value As String)
            m_TaskName = value
        End Set
    End Property

    Private m_TaskDescription As String
    Public Property TaskDescription() As String
        Get
            Return m_TaskDescription
        End Get
        Set(ByVal value As String)
            m_TaskDescription = value
        End Set
    End Property

    Private m_ClinicMonitoringID As Integer
    ''' <summary>
    ''' Shadows hides the base class member by name. This value lives in its own field, so code
    ''' that reaches the object through a Tormevo.Model base-typed reference reads and writes
    ''' the base member, not this one. The two can hold different numbers.
    ''' </summary>
    Public Shadows Property ClinicMonitoringID() As Integer
        Get
            Return m_ClinicMonitoringID
        End Get
        Set(ByVal value As Integer)
            m_ClinicMonitoringID = value
        End Set
    End Property

    ''' <summary>
    ''' This is held in its own field with no link to the base model, so changing it does not move
    ''' the task to another area in the model.
    ''' </summary>
    Private m_MonitoringFunctionalAreaID As Integer
    Public Property MonitoringFunctionalAreaID() As Integer
        Get
            Return m_MonitoringFunctionalAreaID
        End Get
        Set(ByVal value As Integer)
            m_MonitoringFunctionalAreaID = value
        End Set
    End Property

    Private m_FunctionalAreaNotes As String
    Public Property FunctionalAreaNotes() As String
        Get
            Return m_FunctionalAreaNotes
        End Get
        Set(ByVal value As String)
            m_FunctionalAreaNotes = value
        End Set
    End Property

    Private m_FunctionalAreaName As String
    Public Property FunctionalAreaName() As String
        Get
            Return m_FunctionalAreaName
        End Get
        Set(ByVal value As String)
            m_FunctionalAreaName = value
        End Set
    End Property

    ''' <summary>
    ''' A plain flag with no event and no effect on IsScheduled; any select-all behaviour that uses
    ''' it must be applied by the code that sets it.
    ''' </summary>
    Private m_IsSelectAll As Boolean
    Public Property IsSelectAll() As Boolean
        Get
            Return m_IsSelectAll
        End Get
        Set(ByVal value As Boolean)
            m_IsSelectAll = value
        End Set
    End Property
End Class

''' <summary>
''' Holds only a display string; no time value is parsed from it or kept alongside it.
''' </summary>
Public Class ClinicTimeValue

    Private m_DisplayValue As String
    Public Property DisplayValue() As String
        Get
            Return m_DisplayValue
        End Get
        Set(ByVal value As String)
            m_DisplayValue = value
        End Set
    End Property

End Class

''' <summary>
''' A plain staff row. IsActive is stored as given and is not checked against anything in this
''' class.
''' </summary>
Public Class ClinicStaff

    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Private m_IsActive As Boolean
    Public Property IsActive() As Boolean
        Get
            Return m_IsActive
        End Get
        Set(ByVal value As Boolean)
            m_IsActive = value
        End Set
    End Property

End Class

''' <summary>
''' The event classes add no members to CompositePresentationEvent(Of Boolean); GetEvent uses each
''' type as a key. TaskListChanged is published by MonitoringTasks.IsScheduled.
''' </summary>
Public Class TaskListChanged
    Inherits CompositePresentationEvent(Of Boolean)
End Class

''' <summary>
''' Published by EmployeeList.IsSelected on each real change of selection.
''' </summary>
Public Class EmployeeListChanged
    Inherits CompositePresentationEvent(Of Boolean)
End Class

Public Class ScheduledStartDateChanged
    Inherits CompositePresentationEvent(Of Boolean)
End Class

Public Class ScheduledEndDateChanged
    Inherits CompositePresentationEvent(Of Boolean)
End Class

''' <summary>
''' Published by the IsOnSiteMonitoring and IsSelfMonitoring setters whenever they receive a
''' non-empty value.
''' </summary>
Public Class OnSiteSelfChanged
    Inherits CompositePresentationEvent(Of Boolean)
End Class
