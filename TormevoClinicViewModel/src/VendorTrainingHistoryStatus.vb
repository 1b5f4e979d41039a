''' <summary>
''' Pairs a numeric status value with its display text for the status list.
''' </summary>
Public Class VendorTrainingHistoryStatus
    Public Property ID As Integer
    Public Property Name As String

    Public Sub New(ID As Integer, Name As String)
        Me.ID = ID
        Me.Name = Name
    End Sub
End Class
