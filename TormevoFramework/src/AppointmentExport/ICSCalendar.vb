' Wraps at most one event in a VCALENDAR block, writing the version and product id lines first and
' then the event's own text.
Imports Microsoft.VisualBasic
Imports System.Text
Namespace AppointmentExport
Public Class ICSCalendar
    Implements ICSBase


    Sub New()
        Me.Version = "2.0"
        Me.ProdId = "-//hacksw/handcal//NONSGML v1.0//EN"
    End Sub

    Public Property Version As String
    Public Property ProdId As String
    Public Property CalEvent As ICSEvent
    Public Function EmitText() As String Implements ICSBase.EmitText
        Dim sb As New StringBuilder()
        sb.AppendLine("BEGIN:VCALENDAR")
        sb.AppendLine("VERSION:" & Version)
        sb.AppendLine("PRODID:" & ProdId)
        ' With no event set, the output is a calendar that holds only its header lines.
        If CalEvent IsNot Nothing Then sb.Append(CalEvent.EmitText())
        sb.AppendLine("END:VCALENDAR")
        Return sb.ToString
    End Function

End Class
End Namespace
