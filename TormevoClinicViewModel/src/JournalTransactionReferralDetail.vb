'    ReferralContactDetail			Date			        Initial Contact Date	
'OrganizationID			                ReferralSource			                Referral Source	
'ReferralRefusedReason	                Reason			                        Reason	
'ReferralResult			                Results			                        Results	
'N/A		Comment Date		                    LastModifiedDate	            CommentDate
'FollowUpDate			                Follow-up Date			                Follow-up Date	
'FollowUpResult			                Follow-up Result			            Follow-up Result	

Public Class JournalTransactionReferralDetail
    Inherits ViewModelBase

#Region " Fields "
    ''' <summary>
    ''' Filled from the referral's NotificationDate in Initialize.
    ''' </summary>
    Private m_ContactDate As DateTime
    Private m_ReferralSource As String
    Private m_Reason As String
    Private m_Results As String
    ''' <summary>
    ''' Filled from the referral's LastModifiedDate; the getter drops the time part.
    ''' </summary>
    Private m_CommentDate As DateTime
    ''' <summary>
    ''' Initialize does not fill this; it changes only through the CommentDescription setter.
    ''' </summary>
    Private m_CommentDescription As String
    Private m_StaffName As String
    ''' <summary>
    ''' Nullable and passed through unchanged, so a referral with no follow-up date shows nothing.
    ''' </summary>
    Private m_FollowupDate As Nullable(Of DateTime)
    Private m_FollowupResult As String
    Private m_ReferralContactDetail As Tormevo.Model.ReferralContactDetail
    Private m_ActivityDescription As String
    Private m_ParticipantName As String
#End Region

#Region " Properties "
    Public Property ContactDate As DateTime
        Get
            Return m_ContactDate
        End Get
        Set(value As DateTime)
            m_ContactDate = value
        End Set
    End Property

    Public Property ReferralSource As String
        Get
            Return m_ReferralSource
        End Get
        Set(value As String)
            m_ReferralSource = value
        End Set
    End Property

    Public Property Reason As String
        Get
            Return m_Reason
        End Get
        Set(value As String)
            m_Reason = value
        End Set
    End Property

    Public Property Results As String
        Get
            Return m_Results
        End Get
        Set(value As String)
            m_Results = value
        End Set
    End Property

    Public Property FollowupDate As Nullable(Of DateTime)
        Get
            Return m_FollowupDate
        End Get
        Set(value As Nullable(Of DateTime))
            m_FollowupDate = value
        End Set
    End Property

    Public Property FollowupResult As String
        Get
            Return m_FollowupResult
        End Get
        Set(value As String)
            m_FollowupResult = value
        End Set
    End Property

    Public Property CommentDate As DateTime
        Get
            ' Returns the date part only to drop the time, so 5/2/2021 09:15 shows
            ' as 5/2/2021 00:00. Unlike the follow-up date, this value is never Nothing.
            Return m_CommentDate.Date
        End Get
        Set(value As DateTime)
            m_CommentDate = value
        End Set
    End Property

    Public Property CommentDescription As String
        Get
            Return m_CommentDescription
        End Get
        Set(value As String)
            m_CommentDescription = value
        End Set
    End Property

    Public Property StaffName As String
        Get
            Return m_StaffName
        End Get
        Set(value As String)
            m_StaffName = value
        End Set
    End Property

    Public Property ActivityDescription As String
        Get
            Return m_ActivityDescription
        End Get
        Set(ByVal value As String)
            m_ActivityDescription = value
        End Set
    End Property

    Public Property ParticipantName As String
        Get
            Return m_ParticipantName
        End Get
        Set(ByVal value As String)
            m_ParticipantName = value
        End Set
    End Property

    Public Property ReferralContactDetail As Tormevo.Model.ReferralContactDetail
        Get
            Return m_ReferralContactDetail
        End Get
        Set(ByVal value As Tormevo.Model.ReferralContactDetail)
            m_ReferralContactDetail = value
        End Set
    End Property

#End Region

#Region " Methods "


    ''' <summary>
    ''' Construction runs the model lookups in Initialize immediately.
    ''' </summary>
    Public Sub New(ByVal ReferralContactDetail As Tormevo.Model.JournalTransactionHistory)
        Initialize(ReferralContactDetail)
    End Sub

    Public Sub Initialize(ByVal ReferralContactDetail As Tormevo.Model.JournalTransactionHistory)
        ' This fresh instance is used only to call GetReferralInformation. The journal record
        ' passed in supplies the ActivityId and the activity, participant and staff fields.
        Dim JournalTransactionHistory As New Tormevo.Model.JournalTransactionHistory()
        m_ReferralContactDetail = New Tormevo.Model.ReferralContactDetail()
        ' The lookup result replaces the empty object from the line above. Its fields are read
        ' below without a null check, so the lookup must find a referral for this ActivityId.
        m_ReferralContactDetail = JournalTransactionHistory.GetReferralInformation(ReferralContactDetail.ActivityId)
        Dim organization As Tormevo.Model.Organization = New Tormevo.Model.Organization()
        ' The empty Organization is replaced by the lookup result. Its Name becomes the referral
        ' source on the next lines, so OrganizationID must match an existing organization.
        organization = Tormevo.Model.Organization.GetOrganization(m_ReferralContactDetail.OrganizationID)
        m_ContactDate = m_ReferralContactDetail.NotificationDate
        m_ReferralSource = organization.Name
        ' The refused reason and the result are optional. When one is missing, its field is left
        ' unchanged, which is Nothing on first initialization.
        If Not m_ReferralContactDetail.ReferralRefusedReason Is Nothing Then m_Reason = m_ReferralContactDetail.ReferralRefusedReason.Name
        If Not m_ReferralContactDetail.ReferralResult Is Nothing Then m_Results = m_ReferralContactDetail.ReferralResult.Name
        ' The last-modified time of the referral doubles as the comment date shown to the user.
        m_CommentDate = m_ReferralContactDetail.LastModifiedDate
        m_FollowupDate = m_ReferralContactDetail.FollowUpDate
        m_FollowupResult = m_ReferralContactDetail.FollowUpResult
        ' These last three values come from the journal record, not from the referral detail.
        m_ActivityDescription = ReferralContactDetail.ActivityDescription
        m_ParticipantName = ReferralContactDetail.IndividualName
        m_StaffName = ReferralContactDetail.WICStaffNameModified
    End Sub
#End Region
End Class
