Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor High Risk record, as the view models read it.
    ''' </summary>
    Public Class VendorHighRisk
        Inherits ModelBase

        Public Property ExpirationDate As Date?
        Public Property AssignmentComment As String
        Public Property VendorID As Integer
        Public Property EffectiveDate As Date
        Public Property RemovalComment As String

        ''' <summary>Stores the record (new when its ID is 0) and returns it as stored.</summary>
        Public Shared Function InsertOrUpdateHighRisk(HighRisk As VendorHighRisk) As VendorHighRisk
            Return DataServicesFactory.GetVendorDataservice().SaveVendorHighRisk(HighRisk)
        End Function

        ''' <summary>The vendor's high risk records in force now: begun, and with no expiration date or one still to come (removal sets it to now).</summary>
        Public Shared Function GetCurrentHighRisksByVendor(VendorID As Integer) As List(Of VendorHighRisk)
            Dim now = TormevoDateTime.Now
            Return DataServicesFactory.GetVendorDataservice().GetVendorHighRisksByVendor(VendorID).
                Where(Function(h) h.EffectiveDate <= now AndAlso (Not h.ExpirationDate.HasValue OrElse h.ExpirationDate.Value > now)).ToList()
        End Function
    End Class
End Namespace
