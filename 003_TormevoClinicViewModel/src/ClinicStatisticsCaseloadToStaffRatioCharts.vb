''' <summary>
''' Popup of the clinic statistics screen with the caseload to staff ratio charts of the selected clinics.
''' </summary>
Public Class ClinicStatisticsCaseloadToStaffRatioCharts
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' The caseload to staff ratio of one role.
    ''' </summary>
    Public Class CaseloadToStaffByRole
        Public Property RoleName As String
        Public Property CaseloadToStaff As Decimal
    End Class
End Class
