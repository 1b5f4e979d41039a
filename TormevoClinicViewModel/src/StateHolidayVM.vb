''' <summary>
''' One holiday of the state, local agency or clinic calendar.
''' </summary>
Public Class StateHolidayVM
    Inherits ViewModelBase

    Private m_HolidayDate As Date?
    Private m_Name As String
    Private m_Level As String

    Public Property HolidayDate() As Date?
        Get
            Return m_HolidayDate
        End Get
        Set(ByVal value As Date?)
            m_HolidayDate = value
            RaisePropertyChanged("HolidayDate")
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    ''' <summary>"State", "Local Agency" or "Clinic", as ClinicHolidayVM shows it.</summary>
    Public Property Level() As String
        Get
            Return m_Level
        End Get
        Set(ByVal value As String)
            m_Level = value
            RaisePropertyChanged("Level")
        End Set
    End Property
End Class
