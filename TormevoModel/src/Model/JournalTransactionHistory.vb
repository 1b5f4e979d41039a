Namespace Tormevo.Model
    ''' <summary>
    ''' Journal Transaction History record, as the view models read it.
    ''' </summary>
    Public Class JournalTransactionHistory
        Public Property ActivityDescription As String
        Public Property ActivityId As Integer
        Public Property IndividualName As String
        Public Property WICStaffNameModified As String
        Public Property OccurrenceDate As Date
        Public Property CardHolder As String
        Public Property DeactivateReason As Lookup.DeactivateReason
        Public Property CardNumber As Integer
        Public Property ActivityTypeID As Integer
        Public Property FamilyWICId As String
        Public Property AdditionalInfo As String
        Public Property WICStaffCreatedID As String
        Public Property WICStaffNameCreated As String
        Public Property EBTRedemptionTransactiondetail As EBTRedemptionTransactionDetail
        Public Property VendorName As String
        Public Property VendorWicId As String
        Public Property LaneNumber As Integer
        Public Property ActivityType As String
    End Class
End Namespace
