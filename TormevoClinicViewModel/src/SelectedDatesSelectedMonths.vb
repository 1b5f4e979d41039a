' Holds lists of date choices and month choices for a setting of kind
' ApplyOption.SelectedDatesSelectedMonths, with the shared fields kept by ApplyOptionsData.
Imports Tormevo.Model.AppointmentModule

Public Class SelectedDatesSelectedMonths
    Inherits ApplyOptionsData
    Public Property SelectedDates As List(Of MultiSelectionOptions)
    Public Property SelectedMonths As List(Of MultiSelectionOptions)

    Public Sub New(InID As Integer, HoliDateText As String, NonWorkingDateText As String, _TemplateText As String, _
                   InSelectedDates As List(Of MultiSelectionOptions), InSelectedMonths As List(Of MultiSelectionOptions))
        MyBase.New(InID, HoliDateText, NonWorkingDateText, _TemplateText, ApplyOption.SelectedDatesSelectedMonths)
        ' Both lists are stored by reference as passed, and neither is checked for Nothing or
        ' emptiness.
        Me.SelectedDates = InSelectedDates
        Me.SelectedMonths = InSelectedMonths
    End Sub

End Class
