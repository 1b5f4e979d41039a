Namespace Tormevo.Model

    ''' <summary>
    ''' The filters of the vendor training history search; a filter left unset does not narrow it.
    ''' </summary>
    Public Class VendorTrainingHistorySearchCriteria

        Public Property StartEventDate As Date?
        Public Property EndEventDate As Date?
        Public Property VendorLocalAgencyIDs As List(Of Integer)
        Public Property EventTypeID As Integer?
        Public Property TrainerID As Integer?
        Public Property Status As Integer?
        Public Property VendorWICID As String
        Public Property VendorName As String
        Public Property VendorCorporationID As Integer?

    End Class

End Namespace
