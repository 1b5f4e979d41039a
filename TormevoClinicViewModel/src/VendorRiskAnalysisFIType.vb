''' <summary>
''' One food instrument type as a selectable row. Selected holds the checkbox state.
''' </summary>
Public Class VendorRiskAnalysisFIType
    Inherits ViewModelBase

    Public Property Selected As Boolean
        Get
            Return m_Selected
        End Get
        Set(value As Boolean)
            m_Selected = value
            ' The notification is raised on every assignment, even when the new value equals the
            ' old one, because no comparison precedes it; the other setters here behave the same
            ' way.
            RaisePropertyChanged("Selected")
        End Set
    End Property
    ''' <summary>
    ''' Starts False, so a new row is unselected until the setter is called.
    ''' </summary>
    Private m_Selected As Boolean

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property
    Private m_ID As Integer

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing until assigned, so readers of Name on a fresh row get no text.
    ''' </summary>
    Private m_Name As String

    Public Property Redeemed() As Integer
        Get
            Return m_Redeemed
        End Get
        Set(value As Integer)
            m_Redeemed = value
            RaisePropertyChanged("Redeemed")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to zero when never set.
    ''' </summary>
    Private m_Redeemed As Integer

End Class
