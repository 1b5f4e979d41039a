' Holds lists of week choices and month choices for a setting of kind
' ApplyOption.SelectedWeeksSelectedMonths, with the shared fields kept by ApplyOptionsData.
Imports Tormevo.Model.AppointmentModule

Public Class SelectedWeeksSelectedMonths
    Inherits ApplyOptionsData
    Public Property SelectedWeeks As List(Of MultiSelectionOptions)
    Public Property SelectedMonths As List(Of MultiSelectionOptions)

    Public Sub New(InID As Integer, HoliDateText As String, NonWorkingDateText As String, _TemplateText As String, _
                   InSelectedWeeks As List(Of MultiSelectionOptions), InSelectedMonths As List(Of MultiSelectionOptions))
        MyBase.New(InID, HoliDateText, NonWorkingDateText, _TemplateText, ApplyOption.SelectedWeeksSelectedMonths)
        ' Both lists are stored by reference as passed, and neither is checked for Nothing or
        ' emptiness.
        Me.SelectedWeeks = InSelectedWeeks
        Me.SelectedMonths = InSelectedMonths
    End Sub

End Class
