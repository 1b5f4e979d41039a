Namespace Tormevo.Model
    ''' <summary>
    ''' A vendor registered for a training event that still owes the mandatory training one of its
    ''' assessed violations calls for: the violation and the vendor, as the completion popup lists them.
    ''' </summary>
    Public Class MandatoryTrainingVendor
        Public Property VendorID As Integer
        Public Property VendorName As String
        Public Property VendorViolationID As Integer
        Public Property ViolationDescription As String
        Public Property ViolationIdentifier As String
    End Class
End Namespace
