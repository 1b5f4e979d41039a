Namespace Tormevo.Model

    ''' <summary>
    ''' App roleto staff training type record, as the view models read it.
    ''' </summary>
    Public Class AppRoletoStaffTrainingType
        Inherits ModelBase

        ''' <summary>
        ''' The two IDs make up the whole link between a role and a staff training type. The loaders
        ''' below filter on them.
        ''' </summary>
        Public Property AppRoleID As Integer
        Public Property StaffTrainingTypeID As Integer


        ''' <summary>
        ''' The link's ID becomes whatever the security service returns from the save.
        ''' </summary>
        Public Sub Save()
            ID = DataServicesFactory.GetSecurityDataservice().SaveAppRoletoStaffTrainingType(Me)
        End Sub

        Public Sub Delete()
            DataServicesFactory.GetSecurityDataservice().DeleteAppRoletoStaffTrainingType(ID)
        End Sub

        ''' <summary>
        ''' The service call returns every role-to-training-type link at once.
        ''' </summary>
        Public Shared Function GetAllAppRoletoStaffTrainingTypes() As List(Of AppRoletoStaffTrainingType)
            Return DataServicesFactory.GetSecurityDataservice().GetAppRoletoStaffTrainingTypes()
        End Function

        ''' <summary>
        ''' The whole link set is fetched and then filtered in memory on each call. A role with no
        ''' links gives an empty list.
        ''' </summary>
        Public Shared Function GetAllAppRoletoStaffTrainingTypesByAppRoleID(AppRoleID As Integer) As List(Of AppRoletoStaffTrainingType)
            Return GetAllAppRoletoStaffTrainingTypes().Where(Function(_Link) _Link.AppRoleID = AppRoleID).ToList()
        End Function

        ''' <summary>
        ''' Filters the same way as the role filter above, but on the training type's ID.
        ''' </summary>
        Public Shared Function GetAllAppRoletoStaffTrainingTypesByStaffTrainingTypeID(StaffTrainingTypeID As Integer) As List(Of AppRoletoStaffTrainingType)
            Return GetAllAppRoletoStaffTrainingTypes().Where(Function(_Link) _Link.StaffTrainingTypeID = StaffTrainingTypeID).ToList()
        End Function

    End Class

End Namespace
