' Wraps a Clinic model object for display and for checking the logged-in user's access to it. Most
' properties read or write straight through to the wrapped clinic, while a few build display text
' and return an empty string when the address, phone or altitude entry is absent. Access is
' decided from the user's permitted clinic IDs, which are fetched once per instance and cached.
' Equality and hashing use only the clinic ID.
Imports Tormevo.Model

Public Class ClinicVM
    Inherits ViewModelBase

#Region "Private Members"
    Private m_Clinic As Tormevo.Model.Clinic
    Private m_UserClinics As List(Of Integer)
#End Region

#Region "Public Properties"
    Public Property Clinic As Tormevo.Model.Clinic
        Get
            Return m_Clinic
        End Get
        Set(value As Tormevo.Model.Clinic)
            m_Clinic = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other pass-through properties, this dereferences m_Clinic, so a clinic must be
    ''' supplied before use when the parameterless constructor was called.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return m_Clinic.ID
        End Get
        Set(value As Integer)
            m_Clinic.ID = value
        End Set
    End Property

    Public Property ClinicName As String
        Get
            Return m_Clinic.ClinicName
        End Get
        Set(value As String)
            m_Clinic.ClinicName = value
        End Set
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            ' Joins the alternate id and name, e.g. AlternateId "A7" and name "North" give "A7 -
            ' North".
            Return m_Clinic.AlternateId & " - " & m_Clinic.ClinicName
        End Get
    End Property

    Public Property LocalAgency As Tormevo.Model.LocalAgency
        Get
            Return m_Clinic.LocalAgency
        End Get
        Set(value As Tormevo.Model.LocalAgency)
            m_Clinic.LocalAgency = value
        End Set
    End Property

    Public Property ReferralRadiusInMiles As Nullable(Of Decimal)
        Get
            Return m_Clinic.ReferralRadiusInMiles
        End Get
        Set(value As Nullable(Of Decimal))
            m_Clinic.ReferralRadiusInMiles = value
        End Set
    End Property

    Public ReadOnly Property AltitudeInFeet As String
        Get
            ' Looks up the clinic's AltitudeBloodWorkAdjustmentID in the shared lookup list and
            ' uses the first match's Description.
            Dim altitude = Lookup.AltitudeBloodWorkAdjustment.AltitudeBloodWorkAdjustments.Where(Function(x) x.ID = m_Clinic.AltitudeBloodWorkAdjustmentID).FirstOrDefault
            Return If(altitude Is Nothing, String.Empty, altitude.Description)
        End Get
    End Property

    Public ReadOnly Property PhysicalAddress As String
        Get
            Return If(m_Clinic.CurrentPhysicalAddress Is Nothing, String.Empty, m_Clinic.CurrentPhysicalAddress.GetFullAddress)
        End Get
    End Property

    Public ReadOnly Property TelephoneNumber As String
        Get
            Return If(m_Clinic.Telephone Is Nothing, String.Empty, m_Clinic.Telephone.FormattedPhoneNumber)
        End Get
    End Property

    Public ReadOnly Property AlternateId As String
        Get
            Return m_Clinic.AlternateId
        End Get
    End Property

    Public ReadOnly Property UserClinics As List(Of Integer)
        Get
            ' The IDs are fetched on first access only, so later permission changes are not seen
            ' by this instance.
            If m_UserClinics Is Nothing Then
                m_UserClinics = New List(Of Integer)
                m_UserClinics = AppUser.GetClinicIDsByAppUserAppPermissionCode(AppUser.LoggedInUser.ID, 60045).ToList()
            End If
            Return m_UserClinics
        End Get
    End Property

    Private m_UserHasAccess As Boolean = False
    Public ReadOnly Property UserHasAccess As Boolean
        Get
            ' Outside the clinic context access is always granted; inside it, access is granted
            ' only when this ID is in the user's list, and an empty list returns the stored value,
            ' which starts as False.
            If AppUser.LocationContext = LocationContext.CLINIC Then
                If UserClinics IsNot Nothing AndAlso UserClinics.Count > 0 Then
                    m_UserHasAccess = If(UserClinics.Contains(ID), True, False)
                End If
            Else
                m_UserHasAccess = True
            End If
            Return m_UserHasAccess
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New()

    End Sub

    Public Sub New(Clinic As Model.Clinic)
        m_Clinic = Clinic
    End Sub

#End Region

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Requires an exact runtime type match, so an instance of a derived type never equals a
        ' ClinicVM.
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        End If
        Dim o As ClinicVM = DirectCast(obj, ClinicVM)
        Return o.ID = ID
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Matches Equals by hashing only the ID, so changing ID while the object sits in a hashed
        ' collection would leave it stored under its old hash.
        Return ID.GetHashCode()
    End Function
End Class
