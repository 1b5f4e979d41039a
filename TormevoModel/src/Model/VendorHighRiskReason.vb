Namespace Tormevo.Model
    ''' <summary>
    ''' One reason (a Lookup.VendorHighRiskReason) given for a vendor's high risk record.
    ''' </summary>
    Public Class VendorHighRiskReason
        Inherits ModelBase

        Public Property VendorHighRiskID As Integer
        Public Property lkVendorHighRiskReasonID As Integer

        ''' <summary>Makes these the reasons of their high risk records and returns them as stored.</summary>
        Public Shared Function InsertOrUpdateHighRiskReasons(Reasons As IList(Of VendorHighRiskReason)) As List(Of VendorHighRiskReason)
            Return DataServicesFactory.GetVendorDataservice().SaveVendorHighRiskReasons(Reasons.ToList())
        End Function

        Public Shared Function GetHighRiskReasonsByHighRiskID(VendorHighRiskID As Integer) As List(Of VendorHighRiskReason)
            Return DataServicesFactory.GetVendorDataservice().GetVendorHighRiskReasonsByHighRisk(VendorHighRiskID)
        End Function
    End Class
End Namespace
