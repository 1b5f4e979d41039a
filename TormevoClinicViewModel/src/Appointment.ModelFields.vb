''' <summary>
''' The appointment's keys and links read straight from the model, and the checks and saves the
''' appointment lists make.
''' </summary>
Partial Public Class Appointment

    ''' <summary>
    ''' Each read goes straight to m_AppointmentModel, so it always shows the model's current value,
    ''' and these getters raise no change notices of their own.
    ''' </summary>
    Public ReadOnly Property IndividualID As Integer
        Get
            Return m_AppointmentModel.IndividualID
        End Get
    End Property

    Public ReadOnly Property ClinicID As Integer
        Get
            Return m_AppointmentModel.ClinicID
        End Get
    End Property

    ''' <summary>
    ''' Nothing or 0 means no specific staff member, which is how the calendar code reads it before
    ''' falling back to GenericStaffRoleID.
    ''' </summary>
    Public ReadOnly Property WICStaffID As Integer?
        Get
            Return m_AppointmentModel.WICStaffID
        End Get
    End Property

    Public ReadOnly Property GenericStaffRoleID As Integer?
        Get
            Return m_AppointmentModel.GenericStaffRoleID
        End Get
    End Property

    ''' <summary>
    ''' Returns the model object itself, not the cached AppointmentMadeTypeVM wrapper.
    ''' </summary>
    Public ReadOnly Property AppointmentMadeType As Model.AppointmentMadeType
        Get
            Return m_AppointmentModel.AppointmentMadeType
        End Get
    End Property

    Public ReadOnly Property IsWalkIn As Boolean
        Get
            Return m_AppointmentModel.IsWalkIn
        End Get
    End Property

    Public ReadOnly Property StartDate As Date
        Get
            Return m_AppointmentModel.StartDate
        End Get
    End Property

    Public ReadOnly Property EndDate As Date
        Get
            Return m_AppointmentModel.EndDate
        End Get
    End Property

    Public Property AppointmentStatusID As Integer
        Get
            Return m_AppointmentModel.AppointmentStatusID
        End Get
        Set(value As Integer)
            ' Writes only the model ID. A status wrapper already cached by the AppointmentStatus
            ' property and the Status text keep their old values, and no change notice is raised.
            m_AppointmentModel.AppointmentStatusID = value
        End Set
    End Property

    Public Property AppointmentRescheduleReasonID As Integer
        Get
            Return m_AppointmentModel.AppointmentRescheduleReasonID
        End Get
        Set(value As Integer)
            ' As with the status, a reschedule reason wrapper already cached by
            ' AppointmentRescheduleReason is not rebuilt from the new ID.
            m_AppointmentModel.AppointmentRescheduleReasonID = value
        End Set
    End Property

    Public Property CommentThreadID As Integer?
        Get
            Return m_AppointmentModel.CommentThreadID
        End Get
        Set(value As Integer?)
            m_AppointmentModel.CommentThreadID = value
        End Set
    End Property

    ''' <summary>Links the saved comment thread to the saved appointment.</summary>
    Public Sub AddOrUpdateCommentID(CommentThreadID As Integer)
        m_AppointmentModel.AddOrUpdateCommentID(CommentThreadID)
    End Sub

    ''' <summary>Only an appointment not cancelled and not yet past can be rescheduled.</summary>
    Public Function CanRescheduleAppointment(Param As Object) As Boolean
        ' Only dates are compared. An appointment set for today at 08:00 still passes at 15:00
        ' that day, while one dated before today gives False.
        Return Not m_AppointmentModel.IsCancelled AndAlso m_AppointmentModel.ScheduledDate.Date >= Model.TormevoDate.Today.Date
    End Function

    Public Function CanCancelAppointment(Param As Object) As Boolean
        ' Cancelling follows exactly the reschedule rule.
        Return CanRescheduleAppointment(Param)
    End Function

End Class
