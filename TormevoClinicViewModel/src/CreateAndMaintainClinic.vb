''' <summary>
''' Screen that creates a clinic or maintains its details, hours, staff FTE and rooms.
''' </summary>
Public Class CreateAndMaintainClinic
    Inherits ViewModelBase
    Implements ISavable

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

    Public Property ClinicName As String
        Get
            Return m_Clinic.ClinicName
        End Get
        Set(value As String)
            m_Clinic.ClinicName = value
            PageIsDirty = True
            RaisePropertyChanged("ClinicName")
        End Set
    End Property

    Public Property DisplayName As String
        Get
            Return m_Clinic.DisplayName
        End Get
        Set(value As String)
            m_Clinic.DisplayName = value
            PageIsDirty = True
            RaisePropertyChanged("DisplayName")
        End Set
    End Property

    Public Property EmailAddress As String
        Get
            Return m_Clinic.EmailAddress
        End Get
        Set(value As String)
            m_Clinic.EmailAddress = value
            PageIsDirty = True
            RaisePropertyChanged("EmailAddress")
        End Set
    End Property

    Public Property StartDate As Date?
        Get
            Return m_Clinic.StartDate
        End Get
        Set(value As Date?)
            m_Clinic.StartDate = value
            PageIsDirty = True
            RaisePropertyChanged("StartDate")
        End Set
    End Property

    Public Property IsInactive As Boolean
        Get
            Return m_Clinic.IsInactive
        End Get
        Set(value As Boolean)
            m_Clinic.IsInactive = value
            PageIsDirty = True
            RaisePropertyChanged("IsInactive")
        End Set
    End Property

    ''' <summary>The local agency the clinic belongs to, one of LocalAgencies.</summary>
    Public Property LocalAgencyID As Integer
        Get
            Return m_Clinic.LocalAgencyID
        End Get
        Set(value As Integer)
            m_Clinic.LocalAgencyID = value
            PageIsDirty = True
            RaisePropertyChanged("LocalAgencyID")
        End Set
    End Property

    Public ReadOnly Property LocalAgencies As List(Of Tormevo.Model.LocalAgency) = Tormevo.Model.Clinic.GetAllLocalAgencies()

    ''' <summary>The clinic's working days and default hours of operation.</summary>
    Public ReadOnly Property WorkingDays As String
        Get
            Return If(m_Clinic.WorkingDays Is Nothing, "", String.Join(", ", m_Clinic.WorkingDays))
        End Get
    End Property

    Public ReadOnly Property HoursOfOperation As List(Of Tormevo.Model.ClinicDefaultHoursOfOperation)
        Get
            Return m_Clinic.DefaultHoursOfOperation
        End Get
    End Property

    ''' <summary>The clinic's rooms (none before it is saved).</summary>
    Public ReadOnly Property Rooms As List(Of Tormevo.Model.ClinicRoom)
        Get
            Return If(m_Clinic.ID = 0, New List(Of Tormevo.Model.ClinicRoom), Tormevo.Model.ClinicRoom.GetByClinicID(m_Clinic.ID))
        End Get
    End Property

    ''' <summary>The shell's Save: the clinic needs its name and local agency.</summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        ClearAllValidationErrors()
        If String.IsNullOrWhiteSpace(ClinicName) Then AddValidationError("ClinicName", StringTable.Clinic.ValidationErrorMessages.ClinicNameRequired, MessageType.Erratum)
        If LocalAgencyID = 0 Then AddValidationError("LocalAgencyID", StringTable.Clinic.ValidationErrorMessages.LocalAgencyRequired, MessageType.Erratum)
        IsValidationErrorSummaryVisible = Not IsValid
        Return IsValid
    End Function

    ''' <summary>Adds the clinic, or updates it when it has an ID.</summary>
    Public Function Save() As Boolean Implements ISavable.Save
        Dim _IsNew As Boolean = m_Clinic.ID = 0
        m_Clinic.Save()
        PageIsDirty = False
        RaisePropertyChanged("ID")
        PostStatusMessage(If(_IsNew, StringTable.Clinic.ClinicCreate, StringTable.Clinic.ClinicUpdate))
        Return True
    End Function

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
