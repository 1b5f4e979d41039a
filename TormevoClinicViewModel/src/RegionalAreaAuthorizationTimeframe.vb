' Captures one regional area to clinic association as display strings and IDs at construction,
' looking up the regional area to get its display name. Later changes to the association are not
' seen here, and setting StartDate or EndDate only changes the strings this object holds.
Imports Tormevo.Framework.Logging
Public Class RegionalAreaAuthorizationTimeframe

#Region " Class Members "

    Private m_StartDate As String
    Private m_EndDate As String
    Private m_RegionalAreaName As String
    Private m_RegionalArea As Tormevo.Model.RegionalArea
    Private m_ClinicID As Integer
    Private m_AssociationID As Integer
    Private m_RegionalAreaID As Integer
#End Region

#Region " Constructors "

    ''' <summary>
    ''' Constructor creates new authorization timeframe based on the specified regional area to clinic association
    ''' </summary>
    ''' <param name="RegionalAreaToClinicAssociation"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal RegionalAreaToClinicAssociation As Tormevo.Model.RegionalAreaClinic)
        ' Dates become short date strings in the current culture; a missing end date is shown as
        ' an empty string.
        m_StartDate = RegionalAreaToClinicAssociation.EffectiveStartDate.ToShortDateString()
        If RegionalAreaToClinicAssociation.EffectiveEndDate.HasValue Then
            m_EndDate = RegionalAreaToClinicAssociation.EffectiveEndDate.Value.ToShortDateString()
        Else
            m_EndDate = String.Empty
        End If
        ' With an area ID of zero or below, the name and area stay Nothing.
        If RegionalAreaToClinicAssociation.RegionalAreaID > 0 Then
            ' One lookup for a positive area ID; both the display name and the stored area object
            ' come from its result.
            Dim RegionalArea As Tormevo.Model.RegionalArea = Tormevo.Model.RegionalArea.GetRegionalArea(RegionalAreaToClinicAssociation.RegionalAreaID)
            m_RegionalAreaName = RegionalArea.DisplayName
            m_RegionalArea = RegionalArea
        End If
        m_AssociationID = RegionalAreaToClinicAssociation.ID
        m_ClinicID = RegionalAreaToClinicAssociation.ClinicID
        m_RegionalAreaID = RegionalAreaToClinicAssociation.RegionalAreaID
    End Sub

#End Region

#Region "Public Instance Properties "
    Public Property StartDate As String
        Get
            Return m_StartDate
        End Get
        Set(value As String)
            m_StartDate = value
        End Set
    End Property

    Public Property EndDate As String
        Get
            Return m_EndDate
        End Get
        Set(value As String)
            m_EndDate = value

        End Set
    End Property

    Public ReadOnly Property RegionalAreaName As String
        Get
            Return m_RegionalAreaName
        End Get
    End Property

    Public ReadOnly Property RegionalAreaColumnHeader As String
        Get
            ' Read from the current system configuration on each get, so the column header follows
            ' the configured name for regional areas rather than anything in this association.
            Return Tormevo.Model.SystemConfiguration.Current.RegionalAreaName
        End Get
    End Property

    ''' <summary>
    ''' The association's own record ID, kept apart from the clinic and area IDs that it links.
    ''' </summary>
    Public ReadOnly Property AuthorizationID As Integer
        Get
            Return m_AssociationID
        End Get
    End Property


    Public ReadOnly Property ClinicID As Integer
        Get
            Return m_ClinicID
        End Get
    End Property

    Public ReadOnly Property RegionalAreaID As Integer
        Get
            Return m_RegionalAreaID
        End Get
    End Property
#End Region

End Class
