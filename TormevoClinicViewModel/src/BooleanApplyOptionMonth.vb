' Holds a yes/no answer for a setting of kind ApplyOption.OnEveryMonth, with the shared fields
' kept by ApplyOptionsData.
Imports Tormevo.Model.AppointmentModule

Public Class BooleanApplyOptionMonth
    Inherits ApplyOptionsData
    Public Property SelectedOption As Boolean

    Public Sub New(InID As Integer, HoliDateText As String, NonWorkingDateText As String, _TemplateText As String, _
                   InAnswer As String)
        MyBase.New(InID, HoliDateText, NonWorkingDateText, _TemplateText, ApplyOption.OnEveryMonth)
        ' Only "No" maps to False; every other string, Nothing or empty included, maps to True.
        Me.SelectedOption = If(InAnswer = "No", False, True)
    End Sub

End Class
