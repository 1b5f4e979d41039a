Namespace Tormevo.Model
    ''' <summary>
    ''' Referral Contact Detail record, as the view models read it.
    ''' </summary>
    Public Class ReferralContactDetail
        Inherits ModelBase

        Public Property ReferralResult As Lookup.ReferralResult
        Public Property NotificationDate As Date
        Public Property Organization As Organization
        Public Property ReferralRefusedReason As Lookup.ReferralRefusedReason
        Public Property FollowUpDate As Date
        Public Property FollowUpResult As String
        Public Property ReferralContact As ReferralContact
        Public Property CommentThreadID As Integer?
        Public Property ActivityId As Integer
        Public Property ActivityDescription As String
        Public Property IndividualName As String
        Public Property WICStaffNameModified As String
        Public Property OrganizationID As Integer
        ''' <summary>
        ''' ReferralContact.SaveOrUpdateReferralContactDetail sets this to the owning contact's ID
        ''' just before storing the detail, and then writes the ID the data service returns into
        ''' this detail's ID. Calling it again with that ID set stores the same detail again rather
        ''' than adding a new one.
        ''' </summary>
        Public Property ReferralContactID As Integer
    End Class
End Namespace
