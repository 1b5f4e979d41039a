Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Search Result record, as the view models read it.
    ''' </summary>
    Public Class VendorSearchResult
        Inherits ModelBase

        Public Property WicID As String
        Public Property Name As String
        Public Property PeerGroup As String
        Public Property LocalAgency As String
        Public Property Parent As String
        Public Property GeographicAreaName As String
        Public Property StatusDisplay As String
        Public Property IsEligibleForPriceSurveyCascade As Boolean
        ''' <summary>
        ''' FullAddress is its own auto-property; nothing in this class builds it from Address1,
        ''' City, StateName and ZipCode below, so the two can disagree.
        ''' </summary>
        Public Property FullAddress As String
        ''' <summary>
        ''' Likewise ContactName is not derived from ContactFirstName and ContactLastName; each is
        ''' set on its own.
        ''' </summary>
        Public Property ContactName As String
        Public Property ContactFirstName As String
        Public Property ContactLastName As String
        Public Property ContactTitle As String
        Public Property ContactEmailAddress As String
        ''' <summary>
        ''' Nullable Boolean: Nothing is a third state beside True and False, so read it with
        ''' HasValue or GetValueOrDefault.
        ''' </summary>
        Public Property DoNotContact As Boolean?
        Public Property IsReadOnly As Boolean
        Public Property LocalAgencyID As Integer?
        Public Property VendorID As Integer
        ''' <summary>
        ''' Plain Integer and Booleans: unset they read as 0 and False.
        ''' </summary>
        Public Property EventID As Integer
        Public Property Attended As Boolean
        Public Property Registered As Boolean
        Public Property Address1 As String
        Public Property City As String
        Public Property StateName As String
        Public Property ZipCode As String
        Public Property GeographicAreaID As Integer?
        Public Property SNAPID As String
    End Class
End Namespace
