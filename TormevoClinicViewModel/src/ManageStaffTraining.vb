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
