' Extends a calendar day with the list of time slots that conflict on that day, plus a flag
' derived from that list.
Option Strict On
Imports Tormevo.Framework.Logging
Imports Tormevo.Framework.Services
Imports Tormevo.Model.CalendarModule
Imports Tormevo.Framework.Utility

Public Class ApplyTemplatesSD
    Inherits CalendarDay

#Region " ConflictingTimeSlots "
    Protected m_ConflictingTimeSlots As IList(Of TimeSlot)
    Public Property ConflictingTimeSlots As IList(Of TimeSlot)
        Get
            Return m_ConflictingTimeSlots
        End Get
        Set(value As IList(Of TimeSlot))
            m_ConflictingTimeSlots = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False both when the list is Nothing and when it is empty.
    ''' </summary>
    Public ReadOnly Property HasConflictingTimeSlots As Boolean
        Get
            If Not m_ConflictingTimeSlots Is Nothing Then
                Return m_ConflictingTimeSlots.Count > 0
            End If
            Return False
        End Get
    End Property
#End Region

End Class
