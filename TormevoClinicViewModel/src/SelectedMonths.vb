' Holds a list of month choices for a setting of kind ApplyOption.SelectedMonths, with the shared
' fields kept by ApplyOptionsData.
Imports Tormevo.Model.AppointmentModule

Public Class SelectedMonths
    Inherits ApplyOptionsData
    Public Property SelectedMonths As List(Of MultiSelectionOptions)

    Public Sub New(InID As Integer, HoliDateText As String, NonWorkingDateText As String, _TemplateText As String, _
                   InSelectedMonths As List(Of MultiSelectionOptions))
        MyBase.New(InID, HoliDateText, NonWorkingDateText, _TemplateText, ApplyOption.SelectedMonths)
        ' The list is stored by reference, so the caller's later edits show here.
        Me.SelectedMonths = InSelectedMonths
    End Sub

End Class
