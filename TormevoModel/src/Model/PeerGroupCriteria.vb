Namespace Tormevo.Model
    ''' <summary>
    ''' Peer Group Criteria record, as the view models read it.
    ''' </summary>
    Public Class PeerGroupCriteria
        Inherits ModelBase

        ''' <summary>
        ''' Each measure is a Min/Max pair of non-nullable Decimals, so a bound that was never set
        ''' reads 0, not missing.
        ''' </summary>
        Public Property SalesVolumeMinRange As Decimal
        Public Property SalesVolumeMaxRange As Decimal
        Public Property SNAPSalesMinRange As Decimal
        Public Property SNAPSalesMaxRange As Decimal
        Public Property PopulationCenterMinRange As Decimal
        Public Property PopulationCenterMaxRange As Decimal
        Public Property WICSalesMinRange As Decimal
        Public Property WICSalesMaxRange As Decimal
        Public Property UniqueParticipantsServedMinRange As Decimal
        Public Property UniqueParticipantsServedMaxRange As Decimal
        Public Property NumberOfRegistersMinRange As Decimal
        Public Property NumberOfRegistersMaxRange As Decimal
        Public Property SquareFootageMinRange As Decimal
        Public Property SquareFootageMaxRange As Decimal
        Public Property StoreTypes As List(Of Integer?)
        ''' <summary>
        ''' PeerGroup.SavePeerGroup sets this to the group's ID once the group and these criteria
        ''' are stored.
        ''' </summary>
        Public Property PeerGroupID As Integer
        ''' <summary>
        ''' PeerGroup.CheckGeographicAreaForPeerGroup matches on this field to find a group whose
        ''' criteria use an area.
        ''' </summary>
        Public Property GeographicAreaID As Integer
        ''' <summary>
        ''' The nullable flags leave Nothing for a criterion not set, unlike the ranges above.
        ''' </summary>
        Public Property HasScanners As Boolean?
        Public Property HasWICScanners As Boolean?
        Public Property Above50Percent As Decimal?
        Public Property PreviouslyAuthorized As Boolean?
    End Class
End Namespace
