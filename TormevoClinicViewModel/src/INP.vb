''' <summary>
''' One checkable inappropriate nutrition practice, holding a name and an ID alongside a checked
''' flag; the flag is the only property that raises change notification.
''' </summary>
Public Class INP
    Inherits ViewModelBase


    Private m_Name As String
    Private m_Id As Integer
    Private m_IsChecked As Boolean
    Public Sub New(_Name As String, _Id As Integer, _IsChecked As Boolean)
        m_Name = _Name
        m_Id = _Id
        m_IsChecked = _IsChecked
    End Sub

    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    Public Property Id As Integer
        Get
            Return m_Id
        End Get
        Set(value As Integer)
            m_Id = value
        End Set
    End Property

    Public Property Checked() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(value As Boolean)
            ' Every set marks the page dirty, even when the value is unchanged or is set from code
            ' rather than by the user.
            m_IsChecked = value
            RaisePropertyChanged("Checked")
            ' flag whether page is dirty
            PageIsDirty = True
        End Set
    End Property

End Class
