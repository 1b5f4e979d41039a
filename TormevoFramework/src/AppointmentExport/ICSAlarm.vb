' Writes one VALARM block whose trigger fires a set number of minutes before the event starts;
' ICSEvent appends this block inside its own VEVENT.
Imports Microsoft.VisualBasic
Imports System.Text
Namespace AppointmentExport
Public Class ICSAlarm
    Implements ICSBase
    Public Property TriggerBeforeInMinutes As Integer
    Public Property Action As String = "DISPLAY"
    Public Property Description As String
    Public Function EmitText() As String Implements ICSBase.EmitText
        Dim sb As New StringBuilder()
        sb.AppendLine("BEGIN:VALARM")
        ' A value of 15 gives TRIGGER:-PT15M, a negative duration that means 15 minutes before the
        ' start.
        sb.AppendLine("TRIGGER:-PT" & TriggerBeforeInMinutes.ToString & "M")
        sb.AppendLine("ACTION:" & Action)
        sb.AppendLine("DESCRIPTION:" & Description)
        sb.AppendLine("END:VALARM")
        Return sb.ToString
    End Function

End Class
End Namespace
