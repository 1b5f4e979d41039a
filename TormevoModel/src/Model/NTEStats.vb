Namespace Tormevo.Model

    ''' <summary>
    ''' Not-to-exceed price statistics of a product (UPC) in a vendor peer group, in force from
    ''' EffectiveDate until the next statistics of the same product and group.
    ''' </summary>
    Public Class NTEStats
        Inherits ModelBase

        Public Property EffectiveDate As Date
        Public Property MaximumPrice As Decimal
        Public Property MeanPrice As Decimal
        Public Property PeerGroupID As Integer
        Public Property UPCID As Integer

        ''' <summary>The statistics in force at that moment; Nothing when none are.</summary>
        Public Shared Function GetNteStats(UPCID As Integer, PeerGroupID As Integer, AsOf As Date) As NTEStats
            Return DataServicesFactory.GetVendorDataservice().GetNteStats(UPCID, PeerGroupID, AsOf)
        End Function

    End Class

End Namespace
