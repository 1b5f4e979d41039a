' Wraps a County model for display and falls back to 0 or an empty string for ID, FIPSCode,
' CountyName and State when no model is supplied. CountyName may be upper-cased depending on a
' system-wide setting. Name and ToString both build a "[State] CountyName" label from those
' properties. Equality and hashing depend only on ID.
Imports Tormevo.Model

Public Class CountyVM
    Private m_County As County

    Public ReadOnly Property CountyModel() As County
        Get
            Return m_County
        End Get
    End Property

    ''' <summary>
    ''' Gets the ID of the county
    ''' </summary>
    Public ReadOnly Property ID() As Integer
        Get
            Return If(m_County IsNot Nothing, m_County.ID, 0)
        End Get
    End Property

    ''' <summary>
    ''' FIPS code of the county
    ''' </summary>
    Public ReadOnly Property FIPSCode() As String
        Get
            Return If(m_County IsNot Nothing, m_County.FIPSCode, "")
        End Get
    End Property

    ''' <summary>
    ''' County Name
    ''' </summary>
    Public ReadOnly Property CountyName() As String
        Get
            ' The setting is read on every get, so a change to it shows on the next read.
            If SystemConfiguration.Current.RequiredUpperCase Then
                Return If(m_County IsNot Nothing, m_County.CountyName.ToUpper, "")
            Else
                Return If(m_County IsNot Nothing, m_County.CountyName, "")
            End If
        End Get
    End Property

    ''' <summary>
    ''' State
    ''' </summary>
    Public ReadOnly Property State() As String
        Get
            Return If(m_County IsNot Nothing, m_County.State, "")
        End Get
    End Property

    ''' <summary>
    ''' Gets the Name of this county, combines State and County as "[State] County"
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            ' For State "OH" and county name "Franklin" this yields "[OH] Franklin"; with no model
            ' it yields "[] ".
            Return String.Format("[{0}] {1}", State, CountyName)
        End Get
    End Property

    Public Sub New(ByVal County As County)
        m_County = County
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("[{0}] {1}", State, CountyName)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing OrElse Not TypeOf obj Is CountyVM Then
            Return False
        End If

        Dim CompareCounty As CountyVM = DirectCast(obj, CountyVM)
        ' A wrapper without a model equals nothing, not even itself, so the fallback ID 0 never
        ' matches.
        If CompareCounty.CountyModel Is Nothing Then Return False

        Return CompareCounty.ID = Me.ID
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return ID.GetHashCode
    End Function
End Class
