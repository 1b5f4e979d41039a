Imports Tormevo.Model

''' <summary>
''' The staff training histories of the users who hold roles at one clinic, or at a local agency:
''' the trainings each user owes and those completed. The training calendar returns here after
''' scheduling a training and asks for a refresh.
''' </summary>
Public Class ManageStaffTraining
    Inherits ViewModelBase

    Private m_ClinicID As Integer?
    Private m_LocalAgencyID As Integer?
    Private m_UserTrainings As List(Of Model.StaffTrainingHistory)

    ''' <summary>Opened from the clinic lookup for one clinic; IsReadOnly opens it read-only.</summary>
    Public Sub New(Clinic As ClinicVM, IsReadOnly As Boolean)
        m_ClinicID = Clinic.ID
        PageIsReadOnly = IsReadOnly
        RefreshAllUserTrainings()
    End Sub

    ''' <summary>Opened from the local agency search for every clinic of the agency.</summary>
    Public Sub New(LocalAgency As LocalAgencyVM)
        m_LocalAgencyID = LocalAgency.ID
        RefreshAllUserTrainings()
    End Sub

    ''' <summary>The active training histories of the location's users, by due date.</summary>
    Public Property UserTrainings As List(Of Model.StaffTrainingHistory)
        Get
            Return m_UserTrainings
        End Get
        Set(value As List(Of Model.StaffTrainingHistory))
            m_UserTrainings = value
            RaisePropertyChanged("UserTrainings")
        End Set
    End Property

    ''' <summary>
    ''' Reloads the active training histories of every user holding a role at the clinic (or at the
    ''' local agency), earliest due first.
    ''' </summary>
    Public Sub RefreshAllUserTrainings()
        Dim assignments As List(Of Model.AppUserAppRoleClinic) = If(m_ClinicID.HasValue,
            Model.AppUserAppRoleClinic.GetAppUserAppRoleClinicsByClinic(m_ClinicID.Value),
            Model.AppUserAppRoleClinic.GetAppUserAppRoleClinicsByLocalAgency(m_LocalAgencyID.GetValueOrDefault()))
        Dim userIDs As List(Of Integer) = If(assignments, New List(Of Model.AppUserAppRoleClinic)).Select(Function(_A) _A.AppUserID).Distinct().ToList()
        UserTrainings = Model.StaffTrainingHistory.GetAllStaffTrainingHistorys().
            Where(Function(_H) _H.IsActive AndAlso userIDs.Contains(_H.AppUserID)).
            OrderBy(Function(_H) _H.DueDate).ToList()
    End Sub

End Class
