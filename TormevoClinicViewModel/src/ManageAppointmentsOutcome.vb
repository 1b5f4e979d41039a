''' <summary>
''' Holds a set of possible outcomes for appointment manager usage
''' </summary>
Public Enum ManageAppointmentsOutcome As Byte
    ''' <summary>
    ''' Appointment was scheduled for participant
    ''' </summary>
    Scheduled
    ''' <summary>
    ''' Appointment was cancelled with no reschedule
    ''' </summary>
    Cancelled
    ''' <summary>
    ''' Maybe something went horribly, horribly wrong
    ''' </summary>
    HasErrors
    ''' <summary>
    ''' Appointment was cancelled with no refresh needed
    ''' </summary>
    CancelledNoRefresh
End Enum
