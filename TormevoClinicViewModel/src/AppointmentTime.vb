''' <summary>
''' One appointment length offered for an appointment type: TimeValue minutes, shown as Name.
''' </summary>
Public Class AppointmentTime
    Public Property ID As Integer
    Public Property Name As String
    Public Property TimeValue As Integer
End Class
