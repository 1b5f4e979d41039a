''' <summary>
''' EDDListItem
''' </summary>
Public Class EDDListItem

    Private m_EDD As String

    ''' <summary>
    ''' Wraps one EDD string so it can be listed and bound.
    ''' </summary>
    Public Property EDD As String
        Get
            Return m_EDD
        End Get
        Set(value As String)
            m_EDD = value
        End Set
    End Property

End Class
