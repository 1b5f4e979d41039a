Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Training Compliance Search Result record, as the view models read it.
    ''' </summary>
    Public Class VendorTrainingComplianceSearchResult
        Public Property VendorID As Integer
        Public Property VendorWICId As String
        Public Property Name As String
        Public Property HasNeverAttended As Boolean
        Public Property AnnualDaysDue As String
        Public Property MandatoryDaysDue As String
        Public Property LocalAgencyName As String
    End Class
End Namespace
