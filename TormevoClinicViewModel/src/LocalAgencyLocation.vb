''' <summary>
''' Re-wraps the model of an existing LocalAgencyVM in a view model that is compared and hashed by
''' ID alone. Its DisplayName, "AlternateId - LocalAgencyName", is computed once at construction, so
''' later edits to the model do not change it.
''' </summary>
Public Class LocalAgencyLocation
    Inherits LocalAgencyVM

    Public Sub New(LocalAgency As LocalAgencyVM)

        MyBase.New(LocalAgency.LocalAgency)
        m_DisplayName = LocalAgency.AlternateId & " - " & LocalAgency.LocalAgency.LocalAgencyName

    End Sub

    Private m_DisplayName As String
    Public ReadOnly Property DisplayName As String
        Get
            Return m_DisplayName
        End Get
    End Property

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        If Not TypeOf obj Is LocalAgencyLocation Then Return False

        Dim ReportItem As LocalAgencyLocation = obj
        Return ReportItem.ID = Me.ID

    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Me.ID.GetHashCode
    End Function
End Class
