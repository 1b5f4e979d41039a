' Holds one DayTimeSlotDetial, set at construction and replaceable through DayTimeSlotDetail, with
' no other logic.
Imports Tormevo.Model

Public Class DayTemplateDetails

    Dim m_DayTimeSlotDetail As DayTimeSlotDetial
    Public Sub New(ByVal DayTemplateDetail As DayTimeSlotDetial)
        m_DayTimeSlotDetail = DayTemplateDetail
    End Sub

    Public Property DayTimeSlotDetail As DayTimeSlotDetial
        Get
            Return m_DayTimeSlotDetail
        End Get
        Set(value As DayTimeSlotDetial)
            m_DayTimeSlotDetail = value
        End Set
    End Property

End Class
