' Defines MultiSelectionOptions, one checkable choice with an ID, a label and a selected flag, and
' a setting of kind ApplyOption.SelectedDatesEveryMonth that holds a list of such date choices.
Imports Tormevo.Model.AppointmentModule

Public Class MultiSelectionOptions
    Public Property ID As Integer
    Public Property [Option] As String
    Public Property IsSelected As Boolean
End Class
Public Class SelectedDatesEveyMonth
    Inherits ApplyOptionsData


    Public Property SelectedDates As List(Of MultiSelectionOptions)

    Public Sub New(InID As Integer, HoliDateText As String, NonWorkingDateText As String, _TemplateText As String, _
                   InSelectedDates As List(Of MultiSelectionOptions))
        MyBase.New(InID, HoliDateText, NonWorkingDateText, _TemplateText, ApplyOption.SelectedDatesEveryMonth)
        ' The caller's list is kept by reference, so later changes to it show through this
        ' property.
        Me.SelectedDates = InSelectedDates
    End Sub

End Class
