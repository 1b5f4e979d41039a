' Holds one risk code row for display in a list: its ID, code, display code, description,
' high-risk and active flags, assignment type, and whether it is implemented in the system. The
' properties only store values and raise no change notifications, so a bound view is not told of
' edits made after an item is shown. RiskCodeMaintenance builds these items in its constructor and
' in LoadRiskCodes.
Imports Tormevo.Clinic.ViewModel.Lookup

Public Class RiskCodeDetails

#Region "Data Properties"
    Private m_ID As Integer
    Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Private m_Code As String
    Property Code() As String
        Get
            Return m_Code
        End Get
        Set(ByVal value As String)
            m_Code = value
        End Set
    End Property


    Private m_DisplayCode As String
    Property DisplayCode() As String
        Get
            Return m_DisplayCode
        End Get
        Set(ByVal value As String)
            m_DisplayCode = value
        End Set
    End Property


    Private m_Description As String
    Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property


    Private m_IsHighRisk As Boolean
    Property IsHighRisk() As Boolean
        Get
            Return m_IsHighRisk
        End Get
        Set(ByVal value As Boolean)
            m_IsHighRisk = value
        End Set
    End Property


    Private m_IsActive As Boolean
    Property IsActive() As Boolean
        Get
            Return m_IsActive
        End Get
        Set(ByVal value As Boolean)
            m_IsActive = value
        End Set
    End Property


    Private m_RiskType As Lookup.RiskFactorAssignmentType
    Property RiskType() As Lookup.RiskFactorAssignmentType
        Get
            Return m_RiskType
        End Get
        Set(ByVal value As Lookup.RiskFactorAssignmentType)
            m_RiskType = value
        End Set
    End Property

    ''' <summary>
    ''' Has no backing field, so it always reads the current RiskType. RiskType must be set before
    ''' this is read, because Name is read without a Nothing check.
    ''' </summary>
    ReadOnly Property RiskTypeText() As String
        Get
            Return RiskType.Name
        End Get
    End Property


    Private m_IsImplementedInSystem As Boolean
    Property IsImplementedInSystem() As Boolean
        Get
            Return m_IsImplementedInSystem
        End Get
        Set(ByVal value As Boolean)
            m_IsImplementedInSystem = value
        End Set
    End Property


#End Region

End Class
