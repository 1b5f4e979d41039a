Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Training Type record, as the view models read it.
    ''' </summary>
    Public Class StaffTrainingType
        Inherits ModelBase

        Public Property DueDateInDays As Integer
        Public Property Description As String
        Public Property IsActive As Boolean
        Public Property IsContinuingEducation As Boolean

        Public Sub Save()
            ID = DataServicesFactory.GetSecurityDataservice().SaveStaffTrainingType(Me)
        End Sub

        Public Shared Function GetAllStaffTrainingTypes() As List(Of StaffTrainingType)
            Return DataServicesFactory.GetSecurityDataservice().GetStaffTrainingTypes()
        End Function

        ''' <summary>The type of that ID; Nothing when there is none.</summary>
        Public Shared Function GetStaffTrainingTypeByID(StaffTrainingTypeID As Integer) As StaffTrainingType
            Return GetAllStaffTrainingTypes().FirstOrDefault(Function(t) t.ID = StaffTrainingTypeID)
        End Function
    End Class
End Namespace
