' Keeps the answer for an ApplyOption.OnEveryXWeek setting as text, beside the fields stored by
' ApplyOptionsData.
Imports Tormevo.Model.AppointmentModule

Public Class NumberApplyOptionWeek
    Inherits ApplyOptionsData

    Public Property Answer As String

    Public Sub New(InID As Integer, HoliDateText As String, NonWorkingDateText As String, _TemplateText As String, _
                   InAnswer As String)
        MyBase.New(InID, HoliDateText, NonWorkingDateText, _TemplateText, ApplyOption.OnEveryXWeek)
        ' The text is stored as given, without being parsed into a number.
        Me.Answer = InAnswer
    End Sub

End Class
