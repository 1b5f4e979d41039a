Public Class GeographicAreaHelperClass
    Private m_Name As String        ' This is the City Name, for a Geographic Area with a ctGeographicAreaTypeID = 1 (City)
    ''' <summary>
    ''' When Code is not Nothing it replaces the stored name, even if Code is empty, so reading
    ''' Name back may not return what was set. For example, StateCode "OH", Code Nothing and
    ''' name "Akron" gives "[OH] Akron".
    ''' </summary>
    Public Property Name() As String
        Get
            If Code Is Nothing Then
                Return String.Format("[{0}] {1}", StateCode, m_Name)
            Else
                Return String.Format("[{0}] {1}", StateCode, Code)
            End If
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public Property StateCode() As String
    Public Property CountyID() As Integer
    Public Overrides Function ToString() As String

        Return Name

    End Function
    ' Solution for retricting certain combo boxes to City, County and State, instead of all geographic areas.
    Public Property City() As String
        Get
            Return String.Format("[{0}] {1}", StateCode, m_Name)
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
    Public Property Code() As String
    Public Property ID() As Integer

End Class
