' Wraps a model ABISearchFilter so a view can bind to it, adding selection and eligibility flags.
' Each setter stores the value and then raises a change notification under the property's name,
' which lets bound controls refresh.
Imports Tormevo.Model
Public Class ABISearchFilterVM
    Inherits ViewModelBase
    ''' <summary>
    ''' Backing field for the ABISearchFilter property; in this class it is only assigned through
    ''' that setter.
    ''' </summary>
    Private m_ABISearchFilter As ABISearchFilter

#Region "Properties"
    Private m_IsSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            m_IsSelected = value
            RaisePropertyChanged("IsSelected")
        End Set
    End Property
    Private m_IsEligible As Boolean
    Public Property IsEligible As Boolean
        Get
            Return m_IsEligible
        End Get
        Set(value As Boolean)
            m_IsEligible = value
            RaisePropertyChanged("IsEligible")
        End Set
    End Property

    Public Property ABISearchFilter As ABISearchFilter
        Get
            Return m_ABISearchFilter
        End Get
        Set(value As ABISearchFilter)
            m_ABISearchFilter = value
            RaisePropertyChanged("ABISearchFilter")
        End Set
    End Property

#End Region

End Class
