' Loads one nutrition education journal entry and flattens it into display values for a view. The
' constructor runs Initialize at once. Initialize uses the journal record's ActivityId to fetch
' the contact detail, then reloads the topic for its provider list and looks up the contact for
' its high-risk flag. The rest of the values are copied straight from the journal record. The
' comment thread ID saved during Initialize is used later: the first read of ThreadedCommentsVM
' builds the comments view model from it. That view model's add, edit and delete events can then
' mark this page dirty.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class JournalTransactionNutritionDetail
    Inherits ViewModelBase
#Region " Fields "
    Private m_AppointmentDate As Nullable(Of DateTime)
    Private m_CommentDescription As String
    ''' <summary>
    ''' Holds "Yes", "No" or "N/A" as text rather than a Boolean, so it can be shown directly;
    ''' Initialize chooses which one.
    ''' </summary>
    Private m_IsHighRiskN As String
    Private m_Status As String
    Private m_Method As String
    Private m_Subject As String
    Private m_SubjectDescription As String
    Private m_ProviderName As String
    Private m_Type As String
    Private m_StaffName As String
    ''' <summary>
    ''' Captured in Initialize and read only when ThreadedCommentsVM is first built, so changing it
    ''' after that first read has no effect.
    ''' </summary>
    Private m_CommentThreadID As Nullable(Of Integer)
    Private m_NutritionEducationContactDetail As Tormevo.Model.NutritionEducationContactDetail
    Private m_ActivityDescription As String
    Private m_ParticipantName As String
    ''' <summary>
    ''' Built lazily by the ThreadedCommentsVM getter and reused after that.
    ''' </summary>
    Private m_ThreadedCommentsVM As ThreadedComments
#End Region

#Region " Properties "
    Public Property AppointmentDate As Nullable(Of DateTime)
        Get
            ' Takes the date part to drop the time, so 3/7/2021 14:30 comes
            ' back as 3/7/2021 00:00. A missing date comes back as DateTime.MinValue, so this
            ' getter never returns Nothing.
            Return New Nullable(Of DateTime)(If(m_AppointmentDate.HasValue, m_AppointmentDate.Value.Date, DateTime.MinValue))
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            m_AppointmentDate = value
        End Set
    End Property

    Public Property Status As String
        Get
            Return m_Status
        End Get
        Set(value As String)
            m_Status = value
        End Set
    End Property

    Public Property IsHighRiskN As String
        Get
            Return m_IsHighRiskN
        End Get
        Set(value As String)
            m_IsHighRiskN = value
        End Set
    End Property

    Public Property Method As String
        Get
            Return m_Method
        End Get
        Set(value As String)
            m_Method = value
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

    Public Property Subject As String
        Get
            Return m_Subject
        End Get
        Set(value As String)
            m_Subject = value
        End Set
    End Property

    Public Property SubjectDescription As String
        Get
            Return m_SubjectDescription
        End Get
        Set(value As String)
            m_SubjectDescription = value
        End Set
    End Property

    Public Property ProviderName As String
        Get
            Return m_ProviderName
        End Get
        Set(value As String)
            m_ProviderName = value
        End Set
    End Property

    Public Property Type As String
        Get
            Return m_Type
        End Get
        Set(value As String)
            m_Type = value
        End Set
    End Property

    Public Property NutritionEducationContactDetail As Tormevo.Model.NutritionEducationContactDetail
        Get
            Return m_NutritionEducationContactDetail
        End Get
        Set(ByVal value As Tormevo.Model.NutritionEducationContactDetail)
            m_NutritionEducationContactDetail = value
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

    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            ' Only the first read builds the instance and attaches the handlers, so each event is
            ' wired once no matter how often the property is read.
            If m_ThreadedCommentsVM Is Nothing Then
                If m_CommentThreadID.HasValue Then
                    ' Only the ID is filled in on the CommentThread passed here; with no thread
                    ' ID, an empty ThreadedComments is used instead.
                    m_ThreadedCommentsVM = New ThreadedComments(New Tormevo.Model.CommentThread() With {.ID = m_CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                ' All three comment events go to one handler, so any change to the comments can
                ' flag this page as dirty.
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property
#End Region

#Region " Methods "
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        ' Comment add, edit and delete all come here. The page is marked dirty when the comments
        ' view model has unsaved changes.
        If Not m_ThreadedCommentsVM Is Nothing AndAlso m_ThreadedCommentsVM.PageIsDirty Then Me.PageIsDirty = True
    End Sub

    ''' <summary>
    ''' Construction triggers model lookups right away through Initialize.
    ''' </summary>
    Public Sub New(ByVal NutritionEducationContactDetail As Tormevo.Model.JournalTransactionHistory)
        Initialize(NutritionEducationContactDetail)
    End Sub

    Public Sub Initialize(ByVal JournalNutritionEducationContactDetail As Tormevo.Model.JournalTransactionHistory)
        ' This fresh instance is only used to call the lookup; the record passed in supplies the
        ' ActivityId and the journal-level fields.
        Dim jth As New Tormevo.Model.JournalTransactionHistory()
        m_NutritionEducationContactDetail = New Tormevo.Model.NutritionEducationContactDetail()
        ' The lookup result replaces the empty object created just above. The lines below read the
        ' topic method, topic, type, method and status without null checks, so all of them must be
        ' present.
        m_NutritionEducationContactDetail = jth.GetNutritionEducationInformation(JournalNutritionEducationContactDetail.ActivityId)


        m_Type = m_NutritionEducationContactDetail.NutritionEducationTopicMethod.NutritionEducationTopic.Type.Name

        ' The topic is reloaded by ID so that its providers are available to join.
        Dim NutritionEdTopic As Tormevo.Model.NutritionEducationTopic = Tormevo.Model.NutritionEducationTopic.GetNutritionEducationTopicByID(m_NutritionEducationContactDetail.NutritionEducationTopicMethod.NutritionEducationTopic.ID)
        For Each nutritionEducationTopicProvider As Tormevo.Model.NutritionEducationTopicProvider In NutritionEdTopic.NutritionEducationTopicProviders
            If Not nutritionEducationTopicProvider Is Nothing AndAlso Not nutritionEducationTopicProvider.Provider Is Nothing Then
                ' Null entries and entries without a provider are skipped, and names are joined
                ' with ", ". For example, providers A, Nothing, B give "A, B". The first name goes
                ' in while the field is still Nothing, so no leading separator appears. If there
                ' are no providers, the field stays Nothing.
                If m_ProviderName Is Nothing Then
                    m_ProviderName &= nutritionEducationTopicProvider.Provider.Name
                Else
                    m_ProviderName &= ", " & nutritionEducationTopicProvider.Provider.Name
                End If
            End If
        Next
        m_Subject = m_NutritionEducationContactDetail.NutritionEducationTopicMethod.NutritionEducationTopic.Subject
        m_SubjectDescription = m_NutritionEducationContactDetail.NutritionEducationTopicMethod.NutritionEducationTopic.Description
        m_Method = m_NutritionEducationContactDetail.NutritionEducationTopicMethod.Method.Name
        ' Stored with its time part; the AppointmentDate getter trims it when read.
        m_AppointmentDate = JournalNutritionEducationContactDetail.OccurrenceDate
        m_Status = m_NutritionEducationContactDetail.NutritionEducationStatus.Name
        m_CommentThreadID = m_NutritionEducationContactDetail.CommentThreadID
        m_ActivityDescription = JournalNutritionEducationContactDetail.ActivityDescription
        m_ParticipantName = JournalNutritionEducationContactDetail.IndividualName
        m_StaffName = JournalNutritionEducationContactDetail.WICStaffNameModified
        ' A separate lookup by NutritionEducationContactID, used only for the high-risk flag.
        Dim neContact As Tormevo.Model.NutritionEducationContact = Tormevo.Model.NutritionEducationContact.GetNutritionEducationContact(m_NutritionEducationContactDetail.NutritionEducationContactID)
        ' If no contact is found, the text is set to "N/A" instead of raising an error.
        If Not neContact Is Nothing Then
            If neContact.IsHighRisk Then
                m_IsHighRiskN = "Yes"
            Else
                m_IsHighRiskN = "No"
            End If
        Else
            m_IsHighRiskN = "N/A"
        End If
    End Sub
#End Region
End Class
