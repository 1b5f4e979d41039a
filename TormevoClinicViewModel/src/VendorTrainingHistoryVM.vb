''' <summary>
''' Holds one display row of a training history search, filled field by field from a search result;
''' its properties raise no change notifications.
''' </summary>
Public Class VendorTrainingHistoryVM
    Inherits ViewModelBase
    Public Property EventDate As DateTime
    Public Property EventTitle As String
    Public Property EventType As String
    Public Property Trainer As String
    Public Property VendorWICID As String
    Public Property VendorName As String
    Public Property LocalAgency As String
    Public Property Corporation As String
    Public Property Status As String

End Class
