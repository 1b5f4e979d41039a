Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Training Compliance Search Result record, as the view models read it.
    ''' </summary>
    Public Class VendorTrainingComplianceSearchResult
        Public Property VendorID As Integer
        Public Property VendorWICId As String
        Public Property Name As String
        Public Property HasNeverAttended As Boolean
        ''' <summary>Days left until the vendor's annual training is due again (negative once overdue); Nothing when never attended.</summary>
        Public Property AnnualDaysDue As Integer?
        ''' <summary>Days since the oldest violation whose mandatory training is still outstanding; Nothing when none is.</summary>
        Public Property MandatoryDaysDue As Integer?
        Public Property LocalAgencyName As String

        ''' <summary>
        ''' Every vendor's training compliance: whether it ever attended a training, the days until its
        ''' annual training is due (a year after the last one attended) and how long mandatory training
        ''' has been owed. Given local agencies, only their vendors.
        ''' </summary>
        Public Shared Function VendorTrainingComplianceSearch(LocalAgencyIDs As List(Of Integer)) As List(Of VendorTrainingComplianceSearchResult)
            Return DataServicesFactory.GetVendorDataservice().VendorTrainingComplianceSearch(LocalAgencyIDs)
        End Function
    End Class
End Namespace
