' View model that shows one communication record from a journal transaction history entry. The
' constructor calls Initialize, which looks up the communication result by the entry's ActivityId
' and copies its fields into display strings. Comments for the record come from a ThreadedComments
' view model that is created on first use, and its add, edit and delete events mark this page
' dirty. A view command raises ViewCommunication so a listener can open the communication.
Imports Tormevo.Model

Public Class JournalTransactionCommunications
    Inherits ViewModelBase

#Region " Class Variables "
    ''' <summary>
    ''' Dates are kept as strings already formatted by Initialize, not as date values.
    ''' </summary>
    Private m_CommunicationSentDate As String
    Private m_CommentDescription As String
    Private m_AutoDialerResponseDate As String
    Private m_AutoDialerResponse As String
    Private m_ParticipantName As String
    Private m_ActivityDescription As String
    Private m_ProviderName As String
    Private m_Type As String
    Private m_StaffName As String
    ''' <summary>
    ''' When this has a value, the comments view model opens that thread; otherwise it starts with
    ''' an empty one.
    ''' </summary>
    Private m_CommentThreadID As Integer?
    Private m_CommunicationResultsDetail As Model.CommunicationResults
    Private m_FlowDoc As String
    Private m_Method As String
    Private m_SentTo As String
#End Region

#Region " Events "
    ''' <summary>
    ''' Carries no arguments, so a handler must read the communication details from this instance.
    ''' </summary>
    Public Event ViewCommunication()
#End Region

#Region " Properties "
    Public Property SentTo() As String
        Get
            Return m_SentTo
        End Get
        Set(value As String)
            m_SentTo = value
            RaisePropertyChanged("SentTo")
        End Set
    End Property

    Public Property Method() As String
        Get
            Return m_Method
        End Get
        Set(value As String)
            m_Method = value
            RaisePropertyChanged("Method")
        End Set
    End Property

    Public Property FlowDoc() As String
        Get
            Return m_FlowDoc
        End Get
        Set(value As String)
            m_FlowDoc = value
            RaisePropertyChanged("FlowDoc")
        End Set
    End Property

    ''' <summary>
    ''' Unlike SentTo, Method and FlowDoc, this setter and the ones after it raise no change
    ''' notification, so a bound view sees a new value only when it reads the property again.
    ''' </summary>
    Public Property CommunicationSentDate() As String
        Get
            Return m_CommunicationSentDate
        End Get
        Set(ByVal value As String)
            m_CommunicationSentDate = value
        End Set
    End Property

    Public Property AutoDialerResponseDate() As String
        Get
            Return m_AutoDialerResponseDate
        End Get
        Set(ByVal value As String)
            m_AutoDialerResponseDate = value
        End Set
    End Property

    Public Property AutoDialerResponse() As String
        Get
            Return m_AutoDialerResponse
        End Get
        Set(ByVal value As String)
            m_AutoDialerResponse = value
        End Set
    End Property

    Public Property StaffName() As String
        Get
            Return m_StaffName
        End Get
        Set(ByVal value As String)
            m_StaffName = value
        End Set
    End Property

    Public Property ParticipantName() As String
        Get
            Return m_ParticipantName
        End Get
        Set(ByVal value As String)
            m_ParticipantName = value
        End Set
    End Property

    Public Property ActivityDescription() As String
        Get
            Return m_ActivityDescription
        End Get
        Set(ByVal value As String)
            m_ActivityDescription = value
        End Set
    End Property

    Public Property ProviderName() As String
        Get
            Return m_ProviderName
        End Get
        Set(ByVal value As String)
            m_ProviderName = value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Set(ByVal value As String)
            m_Type = value
        End Set
    End Property

    Public Property CommunicationResultsDetail() As Model.CommunicationResults
        Get
            Return m_CommunicationResultsDetail
        End Get
        Set(ByVal value As Model.CommunicationResults)
            m_CommunicationResultsDetail = value
        End Set
    End Property

    Private m_ThreadedCommentsVM As ThreadedComments
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            ' Created on the first read only; later reads return the same instance, so the three
            ' handlers are attached once.
            If (m_ThreadedCommentsVM Is Nothing) Then
                If (m_CommentThreadID.HasValue) Then
                    ' The CommentThread passed in carries only the ID, which identifies the thread
                    ' to load.
                    m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread() With {.ID = m_CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If

                ' All three comment events go to one handler, which only checks the dirty flag.
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' Shared handler for added, edited and deleted comments; it marks the page dirty when the
    ''' comments view model has unsaved changes.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        If (m_ThreadedCommentsVM IsNot Nothing) Then
            ' This can only set the page dirty, never clear it, so saving must reset PageIsDirty
            ' elsewhere.
            If (m_ThreadedCommentsVM.PageIsDirty) Then
                PageIsDirty = True
            End If
        End If
    End Sub

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New(ByVal CommunicationsContactDetail As Model.JournalTransactionHistory)
        ' All field setup happens in Initialize, so a second call to Initialize refreshes this
        ' instance from another entry.
        Initialize(CommunicationsContactDetail)
    End Sub

#End Region

#Region " Public Methods "
    Public Sub Initialize(ByVal JournalCommunicationContactDetail As Model.JournalTransactionHistory)
        m_CommunicationResultsDetail = New Model.CommunicationResults
        ' The lines below read from the result at once, so a lookup that returns Nothing would
        ' throw a NullReferenceException here.
        m_CommunicationResultsDetail = Tormevo.Model.CommunicationResults.GetCommunicationResultByID(JournalCommunicationContactDetail.ActivityId)

        ' ToShortDateString formats with the current culture, so the text varies by machine
        ' settings.
        m_CommunicationSentDate = m_CommunicationResultsDetail.CommunicationSentDate.ToShortDateString()
        m_ActivityDescription = m_CommunicationResultsDetail.CommunicationResult
        m_FlowDoc = m_CommunicationResultsDetail.Content
        m_SentTo = m_CommunicationResultsDetail.SentTo
        ' The participant name comes from the journal entry, not from the communication result.
        m_ParticipantName = JournalCommunicationContactDetail.IndividualName
        m_AutoDialerResponse = m_CommunicationResultsDetail.AutoDialerResponse
        ' Example: when the result has no response date, HasValue is False and the field becomes
        ' "" instead of a formatted date.
        m_AutoDialerResponseDate = If(m_CommunicationResultsDetail.AutoDialerResponseDate.HasValue, m_CommunicationResultsDetail.AutoDialerResponseDate.Value.ToShortDateString(), "")
        ' Type and Method are reset to empty, while ProviderName and StaffName are not set by this
        ' method.
        m_Type = ""
        m_Method = ""

    End Sub
#End Region

#Region "View Command"

    Private Sub OnViewCommunication(ByVal param As Object)
        ' The command parameter is ignored; only the event is raised.
        RaiseEvent ViewCommunication()
    End Sub

    Public ReadOnly Property ViewCommunicationCommand() As System.Windows.Input.ICommand
        Get
            ' Each read returns a new RelayCommand that wraps the same handler.
            Return New RelayCommand(AddressOf OnViewCommunication)
        End Get
    End Property

#End Region


End Class
