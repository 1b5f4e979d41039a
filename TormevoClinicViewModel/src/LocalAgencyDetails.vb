''' <summary>
''' Screen with the details of a local agency: its clinics, staff FTE and contacts.
''' </summary>
Public Class LocalAgencyDetails
    Inherits ViewModelBase

    Private m_LocalAgency As Tormevo.Model.LocalAgency
    Private m_LocalAgencyStaffFTE As ObservableCollection(Of AppUserAppRoleClinicVM)

    ''' <summary>A new local agency (the local agency search's add opens the view by name).</summary>
    Public Sub New()
        Me.New(New Tormevo.Model.LocalAgency())
    End Sub

    Public Sub New(LocalAgency As Tormevo.Model.LocalAgency)
        m_LocalAgency = LocalAgency
        OnRefreshAllLocalAgencyStaffFTEList()
    End Sub

    Public ReadOnly Property ID As Integer
        Get
            Return m_LocalAgency.ID
        End Get
    End Property

    Public ReadOnly Property LocalAgencyName As String
        Get
            Return m_LocalAgency.LocalAgencyName
        End Get
    End Property

    ''' <summary>The staff role assignments of this agency, one row per assignment.</summary>
    Public ReadOnly Property LocalAgencyStaffFTE As ObservableCollection(Of AppUserAppRoleClinicVM)
        Get
            Return m_LocalAgencyStaffFTE
        End Get
    End Property

    ''' <summary>Reloads the agency's staff assignments (after the staff search screen changed them).</summary>
    Public Sub OnRefreshAllLocalAgencyStaffFTEList()
        m_LocalAgencyStaffFTE = New ObservableCollection(Of AppUserAppRoleClinicVM)(
            Tormevo.Model.AppUserAppRoleClinic.GetAppUserAppRoleClinicsByLocalAgency(m_LocalAgency.ID).Select(Function(x) New AppUserAppRoleClinicVM(x)))
        RaisePropertyChanged("LocalAgencyStaffFTE")
    End Sub
End Class
