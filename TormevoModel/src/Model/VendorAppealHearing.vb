Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Appeal Hearing record, as the view models read it.
    ''' </summary>
    Public Class VendorAppealHearing
        Inherits ModelBase

        Public Property HearingReason As Lookup.HearingReason
        Public Property HearingType As Lookup.HearingType
        Public Property HearingOutcome As Lookup.HearingOutcome
        Public Property RequestedDate As Date
        Public Property ScheduledDate As Date
        Public Property CommentThreadID As Integer?
        Public Property OfficerLastName As String
        Public Property OfficerFirstName As String
        Public Property OfficerID As String
        Public Property Location As String

        ''' <summary>Stores the hearing (a new one when ID is 0) and keeps the ID it was stored under.</summary>
        Public Shared Function Save(Hearing As VendorAppealHearing) As Integer
            Hearing.ID = DataServicesFactory.GetVendorDataservice().SaveVendorAppealHearing(Hearing)
            Return Hearing.ID
        End Function

        ''' <summary>The appeal hearings of that vendor.</summary>
        Public Shared Function GetVendorAppealHearings(VendorID As Integer) As List(Of VendorAppealHearing)
            Return DataServicesFactory.GetVendorDataservice().GetVendorAppealHearings(VendorID)
        End Function

        ''' <summary>The vendor whose appeal the hearing is for.</summary>
        Public Property VendorID As Integer
    End Class
End Namespace
