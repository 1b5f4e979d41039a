''' <summary>
''' Carries one display name, which is "Week1" after construction.
''' </summary>
Public Class WeekHeader
    Public Sub New()
        Name = "Week1"
    End Sub

    Public Property Name As String
End Class
