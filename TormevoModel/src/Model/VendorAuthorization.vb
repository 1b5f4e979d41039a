Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Authorization record, as the view models read it.
    ''' </summary>
    Public Class VendorAuthorization
        Inherits ModelBase

        Public Property VendorAuthorizationSteps As List(Of VendorAuthorizationStep)
        Public Property VendorAuthorizationStatus As Lookup.VendorAuthorizationStatus
        Public Property EffectiveDate As Date
        Public Property ExpirationDate As Date
        Public Property VendorMonitoringVisitID As Integer
        Public Property SystemVendorAuthorizationSteps As String
        Public Property IsCorporate As Boolean
    End Class
End Namespace
