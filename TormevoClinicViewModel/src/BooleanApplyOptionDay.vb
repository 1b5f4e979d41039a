' Holds a yes/no answer for a setting of kind ApplyOption.OnSpecifiedDay, with the shared fields
' kept by ApplyOptionsData.
Imports Tormevo.Model.AppointmentModule

Public Class BooleanApplyOptionDay
    Inherits ApplyOptionsData
    Public Property SelectedOption As Boolean

    Public Sub New(InID As Integer, HoliDateText As String, NonWorkingDateText As String, _TemplateText As String, _
                   InAnswer As String)
        MyBase.New(InID, HoliDateText, NonWorkingDateText, _TemplateText, ApplyOption.OnSpecifiedDay)
        ' Only the exact text "No" gives False; any other answer, including Nothing or an empty
        ' string, gives True.
        Me.SelectedOption = If(InAnswer = "No", False, True)
    End Sub

End Class
