''' <summary>
''' Screen that creates a clinic or maintains its details, hours, staff FTE and rooms.
''' </summary>
Public Class CreateAndMaintainClinic
    Inherits ViewModelBase

    Private m_Clinic As Tormevo.Model.Clinic
    Private m_ClinicStaffFTE As ObservableCollection(Of AppUserAppRoleClinicVM)
    ' Which screen opened this one: the local agency screen or the regional area screen (both False from clinic lookup).
    Private m_OpenedFromLocalAgency As Boolean
    Private m_OpenedFromRegionalArea As Boolean

    ''' <summary>A new clinic (clinic lookup's add opens the view by name).</summary>
    Public Sub New()
        Me.New(New Tormevo.Model.Clinic(), False, False)
    End Sub

    Public Sub New(Clinic As Tormevo.Model.Clinic, OpenedFromLocalAgency As Boolean, OpenedFromRegionalArea As Boolean)
        m_Clinic = Clinic
        m_OpenedFromLocalAgency = OpenedFromLocalAgency
        m_OpenedFromRegionalArea = OpenedFromRegionalArea
        If Clinic IsNot Nothing Then OnRefreshAllClinicStaffFTEList()
    End Sub

    Public ReadOnly Property ClinicModel As Tormevo.Model.Clinic
        Get
            Return m_Clinic
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_Clinic.ID
        End Get
    End Property

    Public ReadOnly Property ClinicName As String
        Get
            Return m_Clinic.ClinicName
        End Get
    End Property

    ''' <summary>The staff role assignments of this clinic, one row per assignment.</summary>
    Public ReadOnly Property ClinicStaffFTE As ObservableCollection(Of AppUserAppRoleClinicVM)
        Get
            Return m_ClinicStaffFTE
        End Get
    End Property

    ''' <summary>Reloads the clinic's staff assignments (after the staff search screen changed them).</summary>
    Public Sub OnRefreshAllClinicStaffFTEList()
        m_ClinicStaffFTE = New ObservableCollection(Of AppUserAppRoleClinicVM)(
            Tormevo.Model.AppUserAppRoleClinic.GetAppUserAppRoleClinicsByClinic(m_Clinic.ID).Select(Function(x) New AppUserAppRoleClinicVM(x)))
        RaisePropertyChanged("ClinicStaffFTE")
    End Sub
End Class
