Namespace Tormevo.Model

    ''' <summary>
    ''' One row of the vendor training history search: a vendor's place in a training event.
    ''' </summary>
    Public Class VendorTrainingHistorySearchResult

        Public Property TrainingEventDate As Date
        Public Property TrainingEventTitle As String
        Public Property TrainingEventType As String
        Public Property Trainer As String
        Public Property VendorWICID As String
        Public Property VendorName As String
        Public Property VendorLocalAgency As String
        Public Property VendorCorporation As String
        Public Property Status As String

    End Class

End Namespace
