''' <summary>
''' The status IDs the screens name in searches and new appointments (1 is what a walk-in is
''' created with, 2 is the rescheduled status).
''' </summary>
Partial Public Class AppointmentStatus

    Public Const Pending As Integer = 1
    Public Const Rescheduled As Integer = 2
    Public Const Complete As Integer = 3
    Public Const Cancelled As Integer = 4
    Public Const NoShow As Integer = 5

End Class
