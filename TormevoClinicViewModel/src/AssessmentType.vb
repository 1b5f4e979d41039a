''' <summary>
''' Plain holder of an assessment type's numeric ID and name with no notifications or validation; ID
''' is 0 and Name is Nothing until set.
''' </summary>
Public Class AssessmentType
    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return Me.m_ID
        End Get
        Set(value As Integer)
            Me.m_ID = value
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return Me.m_Name
        End Get
        Set(value As String)
            Me.m_Name = value
        End Set
    End Property

End Class
