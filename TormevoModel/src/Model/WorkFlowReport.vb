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
        Public Property TotalWaitTime As DateTime
        Public Property TotalServiceTime As DateTime
        Public Property AppointmentTypeID As Integer
        Public Property CheckInDateTime As Date
        Public Property CheckOutDateTime As Date?
    End Class
End Namespace
