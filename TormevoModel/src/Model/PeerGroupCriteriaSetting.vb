Namespace Tormevo.Model
    ''' <summary>
    ''' Peer Group Criteria Setting record, as the view models read it.
    ''' </summary>
    Public Class PeerGroupCriteriaSetting
        Inherits ModelBase

        Public Property GeographicAreaActive As Boolean?
        Public Property PopulationCenterActive As Boolean
        Public Property PopulationCenterPriority As Integer
        Public Property SalesVolumeActive As Boolean
        Public Property SalesVolumePriority As Integer
        Public Property WICSalesActive As Boolean
        Public Property WICSalesPriority As Integer
        Public Property SNAPSalesActive As Boolean
        Public Property SNAPSalesPriority As Integer
        Public Property UniqueParticipantsServedActive As Boolean
        Public Property UniqueParticipantsServedPriority As Integer
        Public Property NumberOfRegistersActive As Boolean
        Public Property NumberOfRegistersPriority As Integer
        Public Property SquareFootageActive As Boolean
        Public Property SquareFootagePriority As Integer
        Public Property GeographicAreaPriority As Integer
        Public Property StoreTypeActive As Boolean
        Public Property StoreTypePriority As Integer
        Public Property HasScannersActive As Boolean
        Public Property HasScannerPriority As Boolean
        Public Property HasWICScannersActive As Boolean
        Public Property HasWICScannersPriority As Boolean
        Public Property Above50PercentActive As Boolean
        Public Property Above50PercentPriority As Integer
        Public Property PreviouslyAuthorizedActive As Boolean
        Public Property PreviouslyAuthorizedPriority As Integer
    End Class
End Namespace
