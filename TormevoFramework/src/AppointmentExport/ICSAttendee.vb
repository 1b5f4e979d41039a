' Holds one attendee's name, mail id and role; ICSEvent reads the name and role directly to build
' its description text.
Imports Microsoft.VisualBasic
Imports System.Text
Namespace AppointmentExport
Public Class ICSAttendee
    Implements ICSBase
    Public Property Name As String
    Public Property MailId As String
    Public Property Role As ICSAttendeeRole

    Public Sub New()
    End Sub
    Public Function EmitText() As String Implements ICSBase.EmitText
        Dim sb As New StringBuilder()
        Return sb.ToString
    End Function

End Class
End Namespace
