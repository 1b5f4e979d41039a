''' <summary>
''' Item for multi-select lists whose Name and ToString show the state code in brackets before the
''' stored name, so code S and name N give "[S] N".
''' </summary>
Public Class MultiSelectObject
    Private m_Name As String
    Public Property Name() As String
        Get
            Return String.Format("[{0}] {1}", StateCode, m_Name)
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public Property ID() As Integer
    Public Property Code() As String
    Public Property StateCode() As String
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
