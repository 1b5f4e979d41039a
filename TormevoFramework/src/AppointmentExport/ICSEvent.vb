' Builds one VEVENT block for a single-day appointment. The date comes from DateTimeStamp, the
' times of day from StartTime and EndTime, and the description from the attendee list. An alarm,
' when set, is nested before the closing line, and ICSCalendar places the whole block inside its
' calendar.
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.Runtime.CompilerServices
Namespace AppointmentExport
Public Class ICSEvent
    Implements ICSBase


    Public Sub New()

    End Sub
    Public Property Uid As String
    Public Property DateTimeStamp As Date
    Public Property Organizer As String
    Public Property Attendees As List(Of ICSAttendee)

    Public Property StartTime As TimeSpan

    Public Property EndTime As TimeSpan

    Public Property Summary As String
    Public Property Location As String
    Public Property Resources As List(Of String)
    Public Property Alarm As ICSAlarm

    Public Function EmitText() As String Implements ICSBase.EmitText
        Dim sb As New StringBuilder()
        sb.AppendLine("BEGIN:VEVENT")
        sb.AppendLine("UID:" & Uid)
        ' The stamp is the current UTC time at the moment of emission, not the DateTimeStamp
        ' property, so emitting the same event twice can give different stamps.
        sb.AppendLine("DTSTAMP:" & Date.UtcNow.ToString("yyyyMMdd") & "T" & Date.UtcNow.ToString("HHmmss") & "Z")
        ' Start and end share the same date, so an emitted event never spans midnight. Neither
        ' value carries a trailing Z, so these times are not marked as UTC.
        sb.AppendLine("DTSTART:" & Me.DateTimeStamp.ToString("yyyyMMdd") & "T" & StartTime.ToString().Remove(":"))
        sb.AppendLine("DTEND:" & Me.DateTimeStamp.ToString("yyyyMMdd") & "T" & EndTime.ToString().Remove(":"))
        sb.AppendLine("SUMMARY:" & Summary)
        sb.AppendLine("LOCATION:" & Location)
        sb.AppendLine("DESCRIPTION:" & GetBodyDescription(Attendees))
        If Alarm IsNot Nothing Then sb.Append(Alarm.EmitText())
        sb.AppendLine("END:VEVENT")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Organizer names are joined with no separator, and other names each get a leading space. For
    ''' example, organizer A with B and C gives "Organizer: A", then an escaped line break, then "Attendees :
    ''' B C".
    ''' </summary>
    Private Function GetBodyDescription(attList As List(Of ICSAttendee)) As String
        ' A null or empty list yields an empty DESCRIPTION value rather than dropping the line.
        If attList Is Nothing OrElse attList.Count = 0 Then Return String.Empty

        Dim sbORGANIZER As New StringBuilder()
        Dim sbATTENDEES As New StringBuilder()

        For Each item As ICSAttendee In attList
            If item.Role = ICSAttendeeRole.OrganizerAttendee Then
                sbORGANIZER.Append(item.Name)
            Else
                sbATTENDEES.Append(" " & item.Name)
            End If
        Next
        Dim sb As New StringBuilder()
        If sbORGANIZER.ToString.Length > 0 Then
            sb.Append("Organizer: ")
            sb.Append(sbORGANIZER.ToString & "\n")
        End If
        If sbATTENDEES.ToString.Length > 0 Then
            sb.Append("Attendees :")
            sb.Append(sbATTENDEES.ToString)
        End If

        Return sb.ToString
    End Function



End Class
End Namespace
