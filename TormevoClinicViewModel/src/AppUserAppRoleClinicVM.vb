''' <summary>
''' Wraps either an approved user-role-clinic assignment or a pending approval record, copying the
''' user's names, user name, role and agency and clinic IDs into fields when it is built. FTE is the
''' only editable value: setting it validates it, writes it back to whichever record was supplied,
''' and raises ValidateTotalFTEValue. RoleStatus shows which constructor ran: "Approved" for the
''' assignment, "Pending" for the approval.
''' </summary>
Public Class AppUserAppRoleClinicVM
    Inherits ViewModelBase


    ''' <summary>
    ''' Raised on every FTE assignment, after the new value has been written to the wrapped record,
    ''' so handlers that read the records see the updated value.
    ''' </summary>
    Public Event ValidateTotalFTEValue()
    ''' <summary>
    ''' Leaves both wrapped records and m_AppRole unset, so RoleName and AppRoleID only work after
    ''' one of the other constructors.
    ''' </summary>
    Sub New()
    End Sub

    Sub New(ByVal AppUserAppRoleClinic As Tormevo.Model.AppUserAppRoleClinic)

        m_AppUserAppRoleClinic = AppUserAppRoleClinic
        m_RoleStatus = "Approved"

        ' The field is assigned directly rather than through the FTE setter, so building the
        ' object neither sets PageIsDirty nor raises ValidateTotalFTEValue.
        m_FTE = m_AppUserAppRoleClinic.FTE
        ' If AppUser or its Person is Nothing, both names stay Nothing.
        If m_AppUserAppRoleClinic.AppUser IsNot Nothing Then
            If m_AppUserAppRoleClinic.AppUser.Person IsNot Nothing Then
                m_UserFirstName = m_AppUserAppRoleClinic.AppUser.Person.FirstName
                m_UserLastName = m_AppUserAppRoleClinic.AppUser.Person.LastName
            End If
        End If
        ' The user name needs only AppUser, so it is filled in even when Person is missing.
        If m_AppUserAppRoleClinic.AppUser IsNot Nothing Then
            m_UserID = m_AppUserAppRoleClinic.AppUser.UserName
        End If
        m_AppRole = m_AppUserAppRoleClinic.AppRole
        m_ClinicID = m_AppUserAppRoleClinic.ClinicID
        m_StateID = m_AppUserAppRoleClinic.StateAgencyID
        m_LocalAgencyID = m_AppUserAppRoleClinic.LocalAgencyID
        m_AppUserID = m_AppUserAppRoleClinic.AppUserID

        ' Set only after every field has been copied.
        ListenforErrorChanges = True
    End Sub
    ''' <summary>
    ''' Mirrors the approved-record constructor field for field, but reads from the pending approval
    ''' record.
    ''' </summary>
    Sub New(ByVal AppUserAppRoleClinicApproval As Tormevo.Model.AppUserAppRoleClinicApproval)

        m_AppUserAppRoleClinicApproval = AppUserAppRoleClinicApproval
        m_RoleStatus = "Pending"
        m_FTE = m_AppUserAppRoleClinicApproval.FTE
        If m_AppUserAppRoleClinicApproval.AppUser IsNot Nothing Then
            If m_AppUserAppRoleClinicApproval.AppUser.Person IsNot Nothing Then
                m_UserFirstName = m_AppUserAppRoleClinicApproval.AppUser.Person.FirstName
                m_UserLastName = m_AppUserAppRoleClinicApproval.AppUser.Person.LastName
            End If
        End If
        If m_AppUserAppRoleClinicApproval.AppUser IsNot Nothing Then
            m_UserID = m_AppUserAppRoleClinicApproval.AppUser.UserName
        End If
        m_AppRole = m_AppUserAppRoleClinicApproval.AppRole
        m_ClinicID = m_AppUserAppRoleClinicApproval.ClinicID
        m_StateID = m_AppUserAppRoleClinicApproval.StateAgencyID
        m_LocalAgencyID = m_AppUserAppRoleClinicApproval.LocalAgencyID
        m_AppUserID = m_AppUserAppRoleClinicApproval.AppUserID

        ListenforErrorChanges = True
    End Sub

#Region " Public Properties "

    Private m_AppUserAppRoleClinic As Tormevo.Model.AppUserAppRoleClinic
    Public ReadOnly Property AppUserAppRoleClinic As Tormevo.Model.AppUserAppRoleClinic
        Get
            Return m_AppUserAppRoleClinic
        End Get
    End Property

    Private m_AppUserAppRoleClinicApproval As Tormevo.Model.AppUserAppRoleClinicApproval
    Public ReadOnly Property AppUserAppRoleClinicApproval As Tormevo.Model.AppUserAppRoleClinicApproval
        Get
            Return m_AppUserAppRoleClinicApproval
        End Get
    End Property

    Private m_UserFirstName As String
    Public ReadOnly Property UserFirstName As String
        Get
            Return m_UserFirstName
        End Get
    End Property

    Private m_UserLastName As String
    Public ReadOnly Property UserLastName As String
        Get
            Return m_UserLastName
        End Get
    End Property


    Private m_UserID As String
    Public ReadOnly Property UserID As String
        Get
            Return m_UserID
        End Get
    End Property

    Private m_RoleName As String
    Public ReadOnly Property RoleName As String
        Get
            ' Reads the name from the role captured at construction rather than from m_RoleName.
            Return m_AppRole.Name
        End Get
    End Property

    Private m_RoleStatus As String
    Public ReadOnly Property RoleStatus As String
        Get
            Return m_RoleStatus
        End Get
    End Property

    Private m_FTE As Decimal?
    Public Property FTE As Decimal?
        Get
            Return m_FTE
        End Get
        Set(ByVal value As Decimal?)
            ' Earlier FTE errors are cleared first, so a corrected value drops the old message.
            ClearValidationErrors("FTE")
            PageIsDirty = True
            m_FTE = value

            ' A value of exactly 1 passes and 1.01 adds an error. Nothing compares as not greater
            ' and adds none. An invalid value is still stored and written back.
            If m_FTE > 1 Then
                AddValidationError("FTE", "FTE can not be greater than 1", MessageType.Erratum)
            End If


            ' The approved record takes precedence. The approval record is used only when no
            ' approved record was supplied.
            If m_AppUserAppRoleClinic IsNot Nothing Then
                m_AppUserAppRoleClinic.FTE = m_FTE
            Else
                m_AppUserAppRoleClinicApproval.FTE = m_FTE
            End If

            ' Raised whether or not the greater-than-1 check failed.
            RaiseEvent ValidateTotalFTEValue()

            RaisePropertyChanged("FTE")
        End Set
    End Property


    Private m_AppRole As Tormevo.Model.AppRole
    Public ReadOnly Property AppRoleID As Integer
        Get
            Return m_AppRole.ID
        End Get
    End Property

    Private m_AppUserID As Integer
    Public ReadOnly Property AppUserID As Integer
        Get
            Return m_AppUserID
        End Get
    End Property

    Private m_ClinicID As Nullable(Of Integer)
    Public ReadOnly Property ClinicID As Nullable(Of Integer)
        Get
            Return m_ClinicID
        End Get
    End Property

    Private m_StateID As Nullable(Of Integer)
    Public ReadOnly Property StateID As Nullable(Of Integer)
        Get
            Return m_StateID
        End Get
    End Property

    Private m_LocalAgencyID As Nullable(Of Integer)
    Public ReadOnly Property LocalAgencyID As Nullable(Of Integer)
        Get
            Return m_LocalAgencyID
        End Get
    End Property

#End Region

End Class
