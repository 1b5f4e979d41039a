''' <summary>
''' The days and time slots of one week of a clinic hours template.
''' </summary>
Public Class WeekTemplateDetails
    Inherits ViewModelBase

    Private m_DayTimeSlotDetails As List(Of DayTimeSlotDetial)

    ' The caller fills the list after handing it over, so the list itself is kept, not a copy.
    Public Sub New(ByVal DayTimeSlotDetails As List(Of DayTimeSlotDetial))
        m_DayTimeSlotDetails = DayTimeSlotDetails
    End Sub

    Public ReadOnly Property DayTimeSlotDetails As List(Of DayTimeSlotDetial)
        Get
            Return m_DayTimeSlotDetails
        End Get
    End Property
End Class
