' Holds lists of day choices and week choices for a setting of kind
' ApplyOption.SelectedDaysSelectedWeeks, with the shared fields kept by ApplyOptionsData.
Imports Tormevo.Model.AppointmentModule

Public Class SelectedDaysSelectedWeeks
    Inherits ApplyOptionsData
    Public Property SelectedDays As List(Of MultiSelectionOptions)
    Public Property SelectedWeeks As List(Of MultiSelectionOptions)

    Public Sub New(InID As Integer, HoliDateText As String, NonWorkingDateText As String, _TemplateText As String, _
                   InSelectedDays As List(Of MultiSelectionOptions), InSelectedWeeks As List(Of MultiSelectionOptions))
        MyBase.New(InID, HoliDateText, NonWorkingDateText, _TemplateText, ApplyOption.SelectedDaysSelectedWeeks)
        ' Both lists are stored by reference as passed, and neither is checked for Nothing or
        ' emptiness.
        Me.SelectedDays = InSelectedDays
        Me.SelectedWeeks = InSelectedWeeks
    End Sub

End Class
