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

Imports System.Collections.ObjectModel

''' <summary>
''' The staff training of the users who hold a role at a clinic or a local agency: one row per
''' training history of each such user.
''' </summary>
Public Class ManageStaffTraining
    Inherits ViewModelBase

    Private m_ClinicID As Integer?
    Private m_LocalAgencyID As Integer?
    Private m_LocationName As String
    Private m_UserTrainings As ObservableCollection(Of StaffTrainingHistoryVM)

    ''' <summary>
    ''' The training of the clinic's users; with IsLocalAgencyLevel, of the users of the clinic's
    ''' whole local agency.
    ''' </summary>
    Public Sub New(ByVal Clinic As ClinicVM, ByVal IsLocalAgencyLevel As Boolean)
        If IsLocalAgencyLevel Then
            m_LocalAgencyID = Clinic.Clinic.LocalAgencyID
        Else
            m_ClinicID = Clinic.ID
        End If
        m_LocationName = Clinic.DisplayName
        RefreshAllUserTrainings()
    End Sub

    ''' <summary>The training of the users of the local agency.</summary>
    Public Sub New(ByVal LocalAgency As LocalAgencyVM)
        m_LocalAgencyID = LocalAgency.ID
        m_LocationName = LocalAgency.DisplayName
        RefreshAllUserTrainings()
    End Sub

    ''' <summary>The clinic or local agency whose staff are listed.</summary>
    Public ReadOnly Property LocationName As String
        Get
            Return m_LocationName
        End Get
    End Property

    Public Property UserTrainings As ObservableCollection(Of StaffTrainingHistoryVM)
        Get
            Return m_UserTrainings
        End Get
        Set(value As ObservableCollection(Of StaffTrainingHistoryVM))
            m_UserTrainings = value
            RaisePropertyChanged("UserTrainings")
        End Set
    End Property

    ''' <summary>
    ''' Loads again the training histories of every user holding a role at the location (after a
    ''' training event was scheduled for them, for example).
    ''' </summary>
    Public Sub RefreshAllUserTrainings()
        Dim _Assignments As List(Of Tormevo.Model.AppUserAppRoleClinic) =
            If(m_ClinicID.HasValue, Tormevo.Model.AppUserAppRoleClinic.GetAppUserAppRoleClinicsByClinic(m_ClinicID.Value),
               Tormevo.Model.AppUserAppRoleClinic.GetAppUserAppRoleClinicsByLocalAgency(m_LocalAgencyID.GetValueOrDefault()))
        Dim _UserIDs As List(Of Integer) = _Assignments.Select(Function(_Assignment) _Assignment.AppUserID).Distinct().ToList()
        UserTrainings = New ObservableCollection(Of StaffTrainingHistoryVM)(
            Tormevo.Model.StaffTrainingHistory.GetAllStaffTrainingHistorys().
                Where(Function(_History) _UserIDs.Contains(_History.AppUserID)).
                OrderBy(Function(_History) _History.DueDate).
                Select(Function(_History) New StaffTrainingHistoryVM(_History)))
    End Sub

End Class
