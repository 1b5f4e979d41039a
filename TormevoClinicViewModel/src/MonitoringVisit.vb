''' <summary>
''' Presents a single monitoring visit record to bound views by wrapping a
''' Tormevo.Model.MonitoringVisit instance. Most properties read and write straight through to that
''' model and then raise a change notification under their own name. The model is either a fresh
''' instance made with the object or one handed in by the caller. The Model property exposes that
''' same instance, so edits made here show up there and the reverse. The reopened and closed values
''' are the exception: they live only in fields of this class and are never written into the model.
''' </summary>
Public Class MonitoringVisit
    Inherits ViewModelBase

#Region "Private Member Variables"
    ''' <summary>
    ''' Initialized here so the parameterless constructor yields a usable empty model; the other
    ''' constructor replaces it.
    ''' </summary>
    Private m_MonitoringVisitModel As New Tormevo.Model.MonitoringVisit

    Private m_VendorID As Integer?
    Private m_DateOfVisit As Date?

    Private m_CompletedByAppUserID As Integer?
    Private m_CompletedDate As Date?

    Private m_MonitoringVisitAssessmentID As Integer?
    Private m_MonitoringVisitStatusID As Integer?
    Private m_MonitoringVisitTypeID As Integer?

    ' Hold these outside model until client updated to handle null objects
    Private m_ReopenedDate As DateTime?
    Private m_ReopenedByAppUserID As Integer?
    Private m_ClosedByAppUserID As Integer?

#End Region

#Region "Constructors"
    Sub New()
    End Sub

    ''' <summary>
    ''' Adopts the caller's model instance rather than copying it; passing Nothing makes every
    ''' model-backed property throw a NullReferenceException on access.
    ''' </summary>
    Public Sub New(ByVal MonitoringVisitModel As Tormevo.Model.MonitoringVisit)
        Me.m_MonitoringVisitModel = MonitoringVisitModel
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Setting ID writes the model but raises no PropertyChanged, so bound views keep showing the
    ''' old value until they rebind.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return Me.m_MonitoringVisitModel.ID
        End Get
        Set(ByVal value As Integer)
            Me.m_MonitoringVisitModel.ID = value
        End Set
    End Property
    Public Property VendorID() As Integer?
        Get
            Return Me.m_MonitoringVisitModel.VendorID
        End Get
        Set(ByVal value As Integer?)
            Me.m_MonitoringVisitModel.VendorID = value
            RaisePropertyChanged("VendorID")
        End Set
    End Property

    Public Property DateOfVisit() As Date?
        Get
            Return Me.m_MonitoringVisitModel.DateOfVisit
        End Get
        Set(ByVal value As Date?)
            Me.m_MonitoringVisitModel.DateOfVisit = value
            RaisePropertyChanged("DateOfVisit")
        End Set
    End Property


    Public Property CompletedByAppUserID() As Integer?
        Get
            Return Me.m_MonitoringVisitModel.CompletedByAppUserID
        End Get
        Set(ByVal value As Integer?)
            Me.m_MonitoringVisitModel.CompletedByAppUserID = value
            RaisePropertyChanged("CompletedByAppUserID")
        End Set
    End Property

    Public Property CompletedDate() As Date?
        Get
            Return Me.m_MonitoringVisitModel.CompletedDate
        End Get
        Set(ByVal value As Date?)
            Me.m_MonitoringVisitModel.CompletedDate = value
            RaisePropertyChanged("CompletedDate")
        End Set
    End Property


    ''' <summary>
    ''' Reads and writes the model's ctMonitoringVisitAssessmentID member, but notifications use
    ''' this property's own name, so bindings must target MonitoringVisitAssessmentID.
    ''' </summary>
    Public Property MonitoringVisitAssessmentID() As Integer?
        Get
            Return Me.m_MonitoringVisitModel.ctMonitoringVisitAssessmentID
        End Get
        Set(ByVal value As Integer?)
            Me.m_MonitoringVisitModel.ctMonitoringVisitAssessmentID = value
            RaisePropertyChanged("MonitoringVisitAssessmentID")
        End Set
    End Property

    Public Property MonitoringVisitStatusID() As Integer?
        Get
            Return Me.m_MonitoringVisitModel.lkMonitoringVisitStatusID
        End Get
        Set(ByVal value As Integer?)
            Me.m_MonitoringVisitModel.lkMonitoringVisitStatusID = value
            RaisePropertyChanged("MonitoringVisitStatusID")
        End Set
    End Property

    Public Property MonitoringVisitTypeID() As Integer?
        Get
            Return Me.m_MonitoringVisitModel.lkMonitoringVisitTypeID
        End Get
        Set(ByVal value As Integer?)
            Me.m_MonitoringVisitModel.lkMonitoringVisitTypeID = value
            RaisePropertyChanged("MonitoringVisitTypeID")
        End Set
    End Property

    ''' <summary>
    ''' The raised name follows this property's casing, CommentThreadId, rather than the model's
    ''' CommentThreadID, and bindings must use the same spelling.
    ''' </summary>
    Public Property CommentThreadId() As Integer?
        Get
            Return Me.m_MonitoringVisitModel.CommentThreadID
        End Get
        Set(ByVal value As Integer?)
            Me.m_MonitoringVisitModel.CommentThreadID = value
            RaisePropertyChanged("CommentThreadId")
        End Set
    End Property

    ''' <summary>
    ''' Returns the live wrapped instance, so anything persisting it sees every edit made through
    ''' this view model except the reopened and closed values.
    ''' </summary>
    Public ReadOnly Property Model As Tormevo.Model.MonitoringVisit
        Get
            Return Me.m_MonitoringVisitModel
        End Get
    End Property
    ''' <summary>
    ''' Backed by a field rather than the model, so values set here are not carried in Model and
    ''' must be copied out separately by whoever saves the visit.
    ''' </summary>
    Public Property ReopenedDate() As DateTime?
        Get
            Return m_ReopenedDate
        End Get
        Set(ByVal value As DateTime?)
            m_ReopenedDate = value
            RaisePropertyChanged("ReopenedDate")
        End Set
    End Property

    Public Property ReopenedByAppUserID() As Integer?
        Get
            Return m_ReopenedByAppUserID
        End Get
        Set(ByVal value As Integer?)
            m_ReopenedByAppUserID = value
            RaisePropertyChanged("ReopenedByAppUserID")
        End Set
    End Property

    Public Property ClosedByAppUserID() As Integer?
        Get
            Return m_ClosedByAppUserID
        End Get
        Set(ByVal value As Integer?)
            m_ClosedByAppUserID = value
            RaisePropertyChanged("ClosedByAppUserID")
        End Set
    End Property

#End Region

End Class
