Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Search Filter record, as the view models read it.
    ''' </summary>
    Public Class VendorSearchFilter
        Public Property Probationable As String
        Public Property StartRow As Integer
        Public Property RecordsPerPage As Integer
        ''' <summary>
        ''' Declared without an initializer, so SortFields and every List(Of Integer) filter here
        ''' start as Nothing; code that reads them has to handle Nothing as well as an empty list.
        ''' </summary>
        Public Property SortFields As List(Of SortDescription)
        Public Property VendorName As String
        Public Property LocalAgencyIDs As List(Of Integer)
        Public Property PeerGroupIDs As List(Of Integer)
        Public Property VendorParentID As Integer?
        Public Property VendorStatusIDs As List(Of Integer)
        Public Property VendorWicId As String
        Public Property GeographicAreaIDs As List(Of Integer)
        Public Property StoreTypeIDs As List(Of Integer)
        Public Property VendorAppID As String
        ''' <summary>
        ''' These Booleans default to False and, unlike the nullable properties, have no separate
        ''' unset value.
        ''' </summary>
        Public Property HasOpenInvestigation As Boolean
        Public Property HighRisk As Boolean
        Public Property OpenMonitoringVisit As Boolean
        Public Property SNAPID As String
        Public Property Phone As String
        Public Property Address As String
        Public Property OwnerLastName As String
        ''' <summary>
        ''' Nullable, so Nothing can be told apart from a count of 0.
        ''' </summary>
        Public Property ContractExpiresInDays As Integer?
    End Class
End Namespace
