Namespace Tormevo.Model
    ''' <summary>
    ''' WICTask record, as the view models read it.
    ''' </summary>
    Public Class WICTask
        Inherits ModelBase

        Public Property WICTaskType As WICTaskType
        Public Property UnderReviewedByUserID As Integer
        Public Property AppUser As AppUser
        Public Property WarehouseID As Integer
        Public Property WICTaskTypeID As Integer
        Public Property WICTaskStatusID As Integer
        Public Property WICTaskStatus As Lookup.WICTaskStatus
        Public Property WICTaskPriorityLevelID As Integer
        Public Property VendorRelatedID As Integer
        Public Property VendorID As Integer
        Public Property StateAgencyID As Integer
        Public Property StaffTrainingHistoryID As Integer
        Public Property StaffEducationID As Integer
        Public Property LocalAgencyID As Integer
        Public Property InventoryTransferRequestID As Integer
        Public Property DueDate As Date
        Public Property CustomerServiceIssueID As Integer
        Public Property CompletionDate As Date
        Public Property CommentThreadID As Integer?
        Public Property ClinicID As Integer
        Public Property AssignmentDate As Date
        Public Property AppUserID As Integer
        Public Property AppUserAppRoleClinicApprovalID As String
        Public Property AppRoleID As Integer
    End Class
End Namespace
