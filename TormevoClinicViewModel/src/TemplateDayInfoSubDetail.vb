Public Class TemplateDayInfoSubDetail
    Inherits ViewModelBase

    Private m_SubDetail As String
    Private m_StatusColor As String = "Black"

    Public Property SubDetail() As String
        Get
            Return m_SubDetail
        End Get
        Set(ByVal value As String)
            m_SubDetail = value
            RaisePropertyChanged("SubDetail")
        End Set
    End Property
    Public Property StatusColor() As String
        Get
            Return m_StatusColor
        End Get
        Set(ByVal value As String)
            ' Like SubDetail, raises a change notice, so a colour set after binding is
            ' shown.
            m_StatusColor = value
            RaisePropertyChanged("StatusColor")
        End Set
    End Property
End Class
