Namespace Tormevo.Model
    ''' <summary>
    ''' WICTask record, as the view models read it.
    ''' </summary>
    Public Class WICTask
        Inherits ModelBase

        Public Property WICTaskType As WICTaskType
        Public Property UnderReviewedByUserID As Integer?
        Public Property AppUser As AppUser
        Public Property WarehouseID As Integer
        Public Property WICTaskTypeID As Integer
        Public Property WICTaskStatusID As Integer
        Public Property WICTaskStatus As Lookup.WICTaskStatus
        Public Property WICTaskPriorityLevelID As Integer
        Public Property VendorRelatedID As Integer?
        Public Property VendorID As Integer?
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
        Public Property AppUserID As Integer?
        Public Property AppUserAppRoleClinicApprovalID As Integer?
        Public Property AppRoleID As Integer

        Public Property Description As String
        Public Property WICTaskPriorityLevel As Lookup.WICTaskPriorityLevel
        Public Property StateAccountingExpenseReportID As Integer?
        Public Property StateAccountingExpenseReport As StateAccountingExpenseReport
        ''' <summary>The staff member tasked when no user is (AppStaff is that staff member).</summary>
        Public Property Staff As Integer?
        Public Property AppStaff As WICStaff

        ' Task types and statuses the screens name by number (28 and 11 as they give them; the rest guessed).
        Private Const WarehouseTransferTaskTypeID As Integer = 28
        Private Const CustomerServiceIssueResolveTaskTypeID As Integer = 20
        Private Const VendorLocalAgencyAssignedTaskTypeID As Integer = 21
        Private Const NewStatusID As Integer = 1
        Private Const ClosedStatusID As Integer = 3
        Private Const NormalPriorityLevelID As Integer = 3

        ''' <summary>Adds the task, or updates it when it has an ID.</summary>
        Public Shared Sub AddOrUpdateWICTask(Task As WICTask)
            Task.ID = DataServicesFactory.GetCommonDataservice().SaveWICTask(Task)
        End Sub

        Public Shared Sub CreateNewTask(Task As WICTask)
            Task.ID = 0
            AddOrUpdateWICTask(Task)
        End Sub

        ''' <summary>Closes the open tasks of the criteria's vendor and task type.</summary>
        Public Shared Sub ClearTask(Criteria As WICTask)
            DataServicesFactory.GetCommonDataservice().CloseWICTasks(Criteria.VendorID, Nothing, Criteria.WICTaskTypeID, ClosedStatusID)
        End Sub

        ''' <summary>Closes the open resolve tasks of the customer service issue.</summary>
        Public Shared Sub CloseCustomerServiceIssueWICTask(CustomerServiceIssueID As Integer)
            DataServicesFactory.GetCommonDataservice().CloseWICTasks(Nothing, CustomerServiceIssueID, CustomerServiceIssueResolveTaskTypeID, ClosedStatusID)
        End Sub

        ''' <summary>A new task to resolve the customer service issue.</summary>
        Public Shared Sub CreateCustomerServiceIssueAssignedToResolveTask(Issue As CustomerServiceIssue)
            CreateNewTask(New WICTask With {.WICTaskTypeID = CustomerServiceIssueResolveTaskTypeID, .CustomerServiceIssueID = Issue.ID, .Description = Issue.Description,
                .CommentThreadID = Issue.CommentThreadID, .DueDate = Issue.TargetResolutionDate.GetValueOrDefault(TormevoDate.Today), .AssignmentDate = TormevoDate.Today,
                .WICTaskStatusID = NewStatusID, .WICTaskPriorityLevelID = NormalPriorityLevelID})
        End Sub

        ''' <summary>A new warehouse-transfer task for the request, on its sending warehouse.</summary>
        Public Shared Sub CreateInventoryTransferRequestTask(Request As InventoryTransferRequest)
            CreateNewTask(New WICTask With {.WICTaskTypeID = WarehouseTransferTaskTypeID, .InventoryTransferRequestID = Request.ID, .WarehouseID = Request.FromWarehouseID.GetValueOrDefault(),
                .AssignmentDate = TormevoDate.Today, .WICTaskStatusID = NewStatusID, .WICTaskPriorityLevelID = NormalPriorityLevelID})
        End Sub

        ''' <summary>A new task telling the local agency that the vendor was assigned to it.</summary>
        Public Shared Sub CreateWICTaskForVendorLocalAgencyAssigned(VendorID As Integer, LocalAgencyID As Integer?, Description As String)
            CreateNewTask(New WICTask With {.WICTaskTypeID = VendorLocalAgencyAssignedTaskTypeID, .VendorID = VendorID, .LocalAgencyID = LocalAgencyID.GetValueOrDefault(),
                .Description = Description, .AssignmentDate = TormevoDate.Today, .WICTaskStatusID = NewStatusID, .WICTaskPriorityLevelID = NormalPriorityLevelID})
        End Sub
    End Class
End Namespace
