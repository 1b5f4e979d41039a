' Wraps one FarmersMarketLocationEligibility record for binding, exposing its agency or clinic IDs
' and names plus its season's start date, end date and maximum funding level. Season values are
' not cached: each getter reads and each setter writes the record's FarmersMarketSeason, then
' raises PropertyChanged with the property's name.
Imports Tormevo.Framework.Message
Imports Tormevo.Common.ServiceLocator
Imports Tormevo.Model

Public Class SeasonEligibilityForLocalAgencyOrClinic
    Inherits ViewModelBase

    Private m_SeasonalEndDate As Date
    Private m_SeasonalStartDate As Date

    ''' <summary>
    ''' Copied from the record once in the constructor; assigning these later leaves the wrapped
    ''' record unchanged.
    ''' </summary>
    Public Property LocalAgencyID As Integer?
    Public Property ClinicID As Integer?

    Private m_Location As FarmersMarketLocationEligibility

    ''' <summary>
    ''' Location must not be Nothing because its IDs are read here; the date and funding properties
    ''' also need its FarmersMarketSeason set.
    ''' </summary>
    Public Sub New(ByVal Location As FarmersMarketLocationEligibility)
        m_Location = Location
        LocalAgencyID = Location.LocalAgencyID
        ClinicID = Location.ClinicID
    End Sub


    Public Property SeasonalStartDate As Date
        Get
            Return m_Location.FarmersMarketSeason.SeasonStartDate
        End Get
        Set(value As Date)
            m_Location.FarmersMarketSeason.SeasonStartDate = value
            RaisePropertyChanged("SeasonalStartDate")
        End Set
    End Property

    Public ReadOnly Property LocalAgencyName As String
        Get
            ' Gives an empty string instead of Nothing when no agency is attached, so a bound
            ' label shows blank.
            If m_Location.LocalAgency Is Nothing Then
                Return ""
            Else
                Return m_Location.LocalAgency.DisplayName
            End If
        End Get
    End Property

    Public Property SeasonalEndDate As Date
        Get
            Return m_Location.FarmersMarketSeason.SeasonEndDate
        End Get
        Set(value As Date)
            m_Location.FarmersMarketSeason.SeasonEndDate = value
            RaisePropertyChanged("SeasonalEndDate")
        End Set
    End Property

    Public ReadOnly Property ClinicName As String
        Get
            If m_Location.Clinic Is Nothing Then
                Return ""
            Else
                Return m_Location.Clinic.DisplayName
            End If
        End Get
    End Property

    Public Property MaximumFundingLevel As Decimal
        Get
            Return m_Location.FarmersMarketSeason.MaximumFundingLevel
        End Get
        Set(value As Decimal)
            m_Location.FarmersMarketSeason.MaximumFundingLevel = value
            RaisePropertyChanged("MaximumFundingLevel")
        End Set
    End Property

    Public ReadOnly Property Location As FarmersMarketLocationEligibility
        Get
            Return m_Location
        End Get
    End Property

    ''' <summary>
    ''' Swaps the record's season object without raising PropertyChanged for the dates or funding
    ''' level, which now read from the new season.
    ''' </summary>
    Public WriteOnly Property Season As FarmersMarketSeason
        Set(value As FarmersMarketSeason)
            m_Location.FarmersMarketSeason = value
        End Set
    End Property
End Class
