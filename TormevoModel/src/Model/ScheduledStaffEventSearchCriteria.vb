Namespace Tormevo.Model

    ''' <summary>
    ''' What the staff event calendar searches by: the date range and one location (clinic, or
    ''' local or state agency), and optionally the event title.
    ''' </summary>
    Public Class ScheduledStaffEventSearchCriteria
        Inherits AppointmentSearchCriteriaBase

        Public Property LocalAgencyID As Integer?
        Public Property StateAgencyID As Integer?
        Public Property Title As String
        ''' <summary>True: the title must match whole; False: the event title starts with it.</summary>
        Public Property IsTitleExact As Boolean
    End Class

End Namespace
