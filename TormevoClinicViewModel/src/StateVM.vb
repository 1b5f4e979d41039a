''' <summary>
''' Plain data holder for a state's name, abbreviation and ID.
''' </summary>
Public Class StateVM

    Public Property Name As String
    Public Property Abbreviation As String
    Public Property ID As Integer

End Class
