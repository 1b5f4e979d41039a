''' <summary>
''' One appointment being rescheduled in mass, with the new appointment and its comments.
''' </summary>
Public Class RescheduleInMassAppointmentItem
    Inherits ViewModelBase

    Private m_ThreadedCommentsVM As ThreadedComments

    Public Sub New(AppointmentModel As Model.Appointment, RescheduledAppointmentModel As Model.Appointment)
        Me.AppointmentModel = AppointmentModel
        Me.RescheduledAppointmentModel = RescheduledAppointmentModel
    End Sub

    ''' <summary>The appointment as booked now.</summary>
    Public ReadOnly Property AppointmentModel As Model.Appointment

    ''' <summary>The first available appointment it moves to; Nothing when none was found.</summary>
    Public ReadOnly Property RescheduledAppointmentModel As Model.Appointment

    ''' <summary>The new date as shown; empty when no new appointment was found.</summary>
    Public ReadOnly Property RescheduledDate As String
        Get
            Return If(RescheduledAppointmentModel Is Nothing, String.Empty, RescheduledAppointmentModel.ScheduledDate.ToShortDateString())
        End Get
    End Property

    ''' <summary>The comments of the booked appointment, opened by its thread ID once it has one.</summary>
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                m_ThreadedCommentsVM = If(AppointmentModel.CommentThreadID.HasValue, New ThreadedComments(New Model.CommentThread With {.ID = AppointmentModel.CommentThreadID.Value}), New ThreadedComments())
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

End Class
