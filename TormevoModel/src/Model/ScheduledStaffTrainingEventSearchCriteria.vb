Namespace Tormevo.Model

    ''' <summary>
    ''' What the staff training calendar searches by: the date range, the clinics and, when set,
    ''' the training type.
    ''' </summary>
    Public Class ScheduledStaffTrainingEventSearchCriteria
        Inherits AppointmentSearchCriteriaBase

        Public Property ClinicIDs As List(Of Integer)
        ''' <summary>Nothing searches every training type.</summary>
        Public Property StaffTrainingTypeID As Integer?
    End Class

End Namespace
