Namespace Tormevo.Model
    ''' <summary>
    ''' Work Flow Report record, as the view models read it.
    ''' </summary>
    Public Class WorkFlowReport
        Public Property AppointmentTypeName As String
        Public Property AppointmentID As Integer
        Public Property FamilyName As String
        Public Property IndividualName As String
        Public Property StartTime As DateTime
        ''' <summary>Seconds between check-in and check-out not spent in a function.</summary>
        Public Property TotalWaitTime As Long
        ''' <summary>Seconds spent in the functions of the visit.</summary>
        Public Property TotalServiceTime As Long
        Public Property AppointmentTypeID As Integer
        Public Property CheckInDateTime As Date
        Public Property CheckOutDateTime As Date?
    End Class
End Namespace
