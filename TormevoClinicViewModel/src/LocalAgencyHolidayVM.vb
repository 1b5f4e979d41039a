''' <summary>
''' One holiday of a local agency's calendar: its date, name and level ("State" for the state's
''' holidays the agency shares, "Local Agency" for its own).
''' </summary>
Public Class LocalAgencyHolidayVM
    Inherits ViewModelBase

    Private m_HolidayModel As Model.Holiday
    Private m_HolidayDate As Date?
    Private m_Level As String

    ''' <summary>A holiday kept for the local agency or its state.</summary>
    Public Sub New(ByVal HolidayModel As Model.Holiday)
        m_HolidayModel = HolidayModel
        m_HolidayDate = HolidayModel.HolidayDate
        Level = If(HolidayModel.LocalAgencyID > 0, "Local Agency", "State")
    End Sub

    Public ReadOnly Property HolidayModel As Model.Holiday
        Get
            Return m_HolidayModel
        End Get
    End Property

    Public Property HolidayDate As Date?
        Get
            Return m_HolidayDate
        End Get
        Set(ByVal value As Date?)
            m_HolidayDate = value
            If value.HasValue Then m_HolidayModel.HolidayDate = value.Value
            RaisePropertyChanged("HolidayDate")
        End Set
    End Property

    Public Property Name As String
        Get
            Return m_HolidayModel.Name
        End Get
        Set(ByVal value As String)
            m_HolidayModel.Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Level As String
        Get
            Return m_Level
        End Get
        Set(ByVal value As String)
            m_Level = value
            RaisePropertyChanged("Level")
        End Set
    End Property

End Class
