Namespace Tormevo.Model
    ''' <summary>
    ''' Peer Group Criteria Setting record, as the view models read it.
    ''' </summary>
    Public Class PeerGroupCriteriaSetting
        Inherits ModelBase

        ''' <summary>
        ''' Unlike every other Active flag here, this one is a nullable Boolean, so a new instance
        ''' holds Nothing rather than False; its rank is GeographicAreaPriority further down.
        ''' </summary>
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
        ''' <summary>
        ''' This priority and HasWICScannersPriority are typed Boolean, so they hold True or False
        ''' rather than an integer rank like the other priorities.
        ''' </summary>
        Public Property HasScannerPriority As Boolean
        Public Property HasWICScannersActive As Boolean
        Public Property HasWICScannersPriority As Boolean
        Public Property Above50PercentActive As Boolean
        Public Property Above50PercentPriority As Integer
        Public Property PreviouslyAuthorizedActive As Boolean
        Public Property PreviouslyAuthorizedPriority As Integer
        ''' <summary>
        ''' The two employee-count criteria have only Active flags; this class declares no priority
        ''' for either.
        ''' </summary>
        Public Property NumberOfFulltimeEmployeesActive As Boolean
        Public Property NumberOfParttimeEmployeesActive As Boolean
        ''' <summary>The day the settings were saved; the latest ones effective by today are in force.</summary>
        Public Property EffectiveDate As Date

        ''' <summary>The settings in force today; new (every criterion off) when none were ever saved.</summary>
        Public Shared Function GetActiveSettings() As PeerGroupCriteriaSetting
            ' The two-argument If evaluates the service call once and builds the fallback only
            ' when that call returns Nothing, so integer priorities default to 0.
            Return If(DataServicesFactory.GetVendorDataservice().GetActivePeerGroupCriteriaSetting(TormevoDate.Today), New PeerGroupCriteriaSetting())
        End Function

        Public Sub Save()
            ' ID is replaced with whatever value the data service returns, so read ID after Save
            ' rather than before.
            ID = DataServicesFactory.GetVendorDataservice().SavePeerGroupCriteriaSetting(Me)
        End Sub
    End Class
End Namespace
