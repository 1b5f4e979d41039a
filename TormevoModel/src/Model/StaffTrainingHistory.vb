Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Training History record, as the view models read it.
    ''' </summary>
    Public Class StaffTrainingHistory
        Public Property IsActive As Boolean
        Public Property IsSystemAssigned As Boolean
        Public Property TrainingStatusID As Integer
        Public Property AppUserID As Integer
        Public Property AppRoleID As Integer
        Public Property StaffTrainingTypeID As Integer
        Public Property DueDate As Date
        Public Property CompletionDate As Date
        Public Property StaffEventStaffID As Integer
    End Class
End Namespace
