''' <summary>
''' Base of the inventory audit screens (the audit and its invoices): the audit being worked on,
''' which the child screens share.
''' </summary>
Public Class InventoryAuditVM
    Inherits AuditedViewModelBase(Of Model.InventoryAudit)

    Private m_SelectedInventoryAuditAssessment As Object

    Public Sub New(InventoryAuditID As Integer)
        MyBase.New(If(InventoryAuditID = 0, New Model.InventoryAudit(), Model.InventoryAudit.GetInventoryAudit(InventoryAuditID)))
    End Sub

    ''' <summary>The audit; a new one belongs to the investigation.</summary>
    Public Sub New(InventoryAuditID As Integer, InvestigationID As Integer)
        Me.New(InventoryAuditID)
        If Base.ID = 0 Then Base.InvestigationID = InvestigationID
    End Sub

    ''' <summary>Another screen of the same audit.</summary>
    Public Sub New(Model As InventoryAuditVM)
        MyBase.New(Model.Base)
    End Sub

    ''' <summary>The audit can be changed until it is completed.</summary>
    Public ReadOnly Property IsEnabled As Boolean
        Get
            Return Not Base.CompletedByAppUserID.HasValue
        End Get
    End Property

    Public Property CompletedDate As Date
        Get
            Return Base.CompletedDate
        End Get
        Set(value As Date)
            Base.CompletedDate = value
            RaisePropertyChanged("CompletedDate")
        End Set
    End Property

    Public Property CompletedByAppUserID As Integer?
        Get
            Return Base.CompletedByAppUserID
        End Get
        Set(value As Integer?)
            Base.CompletedByAppUserID = value
            RaisePropertyChanged("CompletedByAppUserID")
            RaisePropertyChanged("IsEnabled")
        End Set
    End Property

    ''' <summary>Date of the first visit; a second visit needs it.</summary>
    Public Property Date1 As Date?
        Get
            Return Base.Date1
        End Get
        Set(value As Date?)
            Base.Date1 = value
            RaisePropertyChanged("Date1")
        End Set
    End Property

    ''' <summary>Date of the second visit.</summary>
    Public Property Date2 As Date?
        Get
            Return Base.Date2
        End Get
        Set(value As Date?)
            Base.Date2 = value
            RaisePropertyChanged("Date2")
        End Set
    End Property

    Public Property CommentThreadID As Integer
        Get
            Return Base.CommentThreadID
        End Get
        Set(value As Integer)
            Base.CommentThreadID = value
            RaisePropertyChanged("CommentThreadID")
        End Set
    End Property

    Public ReadOnly Property InvestigationID As Integer
        Get
            Return Base.InvestigationID
        End Get
    End Property

    Public Property SelectedInventoryAuditAssessment As Object
        Get
            Return m_SelectedInventoryAuditAssessment
        End Get
        Set(value As Object)
            m_SelectedInventoryAuditAssessment = value
            RaisePropertyChanged("SelectedInventoryAuditAssessment")
        End Set
    End Property
        Public Property FormulaSuppliers As List(Of Object)

        Public Property GrocerySuppliers As List(Of Object)
End Class
