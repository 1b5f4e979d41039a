Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Training History record, as the view models read it.
    ''' </summary>
    Public Class StaffTrainingHistory
        Inherits ModelBase

        Public Property IsActive As Boolean
        Public Property IsSystemAssigned As Boolean
        Public Property TrainingStatusID As Integer
        Public Property AppUserID As Integer
        Public Property AppRoleID As Integer
        Public Property StaffTrainingTypeID As Integer
        ''' <summary>
        ''' Like CompletionDate, an unset due date holds Date's default value.
        ''' </summary>
        Public Property DueDate As Date
        ''' <summary>
        ''' This property is not nullable, so an unset completion date holds Date's default value
        ''' rather than Nothing.
        ''' </summary>
        Public Property CompletionDate As Date
        Public Property StaffEventStaffID As Integer

        ''' <summary>
        ''' Stores the history and sets ID to the value the security data service returns for it, so
        ''' a new record takes the ID it was stored under.
        ''' </summary>
        Public Sub Save()
            ID = DataServicesFactory.GetSecurityDataservice().SaveStaffTrainingHistory(Me)
        End Sub

        ''' <summary>
        ''' Every stored history. Each filter below loads this whole list and narrows it in memory,
        ''' so each call fetches all rows.
        ''' </summary>
        Public Shared Function GetAllStaffTrainingHistorys() As List(Of StaffTrainingHistory)
            Return DataServicesFactory.GetSecurityDataservice().GetStaffTrainingHistories()
        End Function

        ''' <summary>
        ''' Matches by equality only, so a status that no history holds gives an empty list.
        ''' </summary>
        Public Shared Function GetAllStaffTrainingHistorysByTrainingStatusID(TrainingStatusID As Integer) As List(Of StaffTrainingHistory)
            Return GetAllStaffTrainingHistorys().Where(Function(h) h.TrainingStatusID = TrainingStatusID).ToList()
        End Function

        Public Shared Function GetAllStaffTrainingHistorysByAppUserID(AppUserID As Integer) As List(Of StaffTrainingHistory)
            Return GetAllStaffTrainingHistorys().Where(Function(h) h.AppUserID = AppUserID).ToList()
        End Function

        Public Shared Function GetAllStaffTrainingHistorysByAppRoleID(AppRoleID As Integer) As List(Of StaffTrainingHistory)
            Return GetAllStaffTrainingHistorys().Where(Function(h) h.AppRoleID = AppRoleID).ToList()
        End Function

        Public Shared Function GetAllStaffTrainingHistorysByStaffTrainingTypeID(StaffTrainingTypeID As Integer) As List(Of StaffTrainingHistory)
            Return GetAllStaffTrainingHistorys().Where(Function(h) h.StaffTrainingTypeID = StaffTrainingTypeID).ToList()
        End Function

        ''' <summary>
        ''' Uses the same in-memory narrowing of the full list, here by StaffEventStaffID.
        ''' </summary>
        Public Shared Function GetAllStaffTrainingHistorysByStaffEventStaffID(StaffEventStaffID As Integer) As List(Of StaffTrainingHistory)
            Return GetAllStaffTrainingHistorys().Where(Function(h) h.StaffEventStaffID = StaffEventStaffID).ToList()
        End Function
    End Class
End Namespace
