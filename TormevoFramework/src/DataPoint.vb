''' <summary>
''' Holds one mapped result as a pair of strings: the identifier of the rule that produced it and
''' the value that rule returned. Both can be changed after construction.
''' </summary>
Public Class DataPoint
    Private m_Identifier As String
    Private m_Value As String

    Public Sub New(ByVal identifier As String, ByVal value As String)
        Me.Identifier = identifier
        Me.Value = value
    End Sub

    Public Property Identifier As String
        Get
            Return m_Identifier
        End Get
        Set(ByVal value As String)
            m_Identifier = value
        End Set
    End Property

    Public Property Value As String
        Get
            Return m_Value
        End Get
        Set(ByVal value As String)
            m_Value = value
        End Set
    End Property

End Class
