' Holds a list of week choices for a setting of kind ApplyOption.SelectedWeeksEveryMonth, with the
' shared fields kept by ApplyOptionsData.
Imports Tormevo.Model.AppointmentModule

Public Class SelectedWeeksEveyMonth
    Inherits ApplyOptionsData


    Public Property SelectedWeeks As List(Of MultiSelectionOptions)

    Public Sub New(InID As Integer, HoliDateText As String, NonWorkingDateText As String, _TemplateText As String, _
                   InSelectedWeeks As List(Of MultiSelectionOptions))
        MyBase.New(InID, HoliDateText, NonWorkingDateText, _TemplateText, ApplyOption.SelectedWeeksEveryMonth)
        ' The list is stored by reference, so the caller's later edits show here.
        Me.SelectedWeeks = InSelectedWeeks
    End Sub

End Class
