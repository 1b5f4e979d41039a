' Search criteria for scheduled training events; the vendor class adds nothing to the master
' calendar criteria, the staff class adds type, history, clinic and name fields.
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Model

Public Class ScheduledVendorTrainingEventSearchCriteria
    Inherits MasterCalendarSearchCriteria

End Class

Public Class ScheduledStaffTrainingEventSearchCriteria
    Inherits MasterCalendarSearchCriteria

    Public Property StaffTrainingTypeID As Integer?
    Public Property StaffTrainingHistory As StaffTrainingHistory
    Public Property ClinicIDs As List(Of Integer)
    Public Property StaffName As String

End Class
