''' <summary>
''' Records which mapping rule failed, by identifier, and the message of the exception it raised.
''' </summary>
Public Class MappingError
    Private m_Identifier As String
    Private m_Error As String

    Public Property Identifier As String
        Get
            Return m_Identifier
        End Get
        Set(ByVal value As String)
            m_Identifier = value
        End Set
    End Property

    Public Property [Error] As String
        Get
            Return m_Error
        End Get
        Set(ByVal value As String)
            m_Error = value
        End Set
    End Property
End Class
