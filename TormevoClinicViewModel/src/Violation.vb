''' <summary>
''' Wraps a Model.Violation so a view can bind to it: most properties read and write straight
''' through to the wrapped model and raise a change notification after each write. A few values live
''' only here rather than in the model: the penalty list, the editable flag and the checked flag.
''' IsChecked also raises its own event so a listener can track selection without watching generic
''' property changes. Model exposes the same wrapped instance, so edits made through this class are
''' already in it when it is read back.
''' </summary>
Public Class Violation
    Inherits ViewModelBase

    ''' <summary>
    ''' The initializer gives the parameterless constructor its own empty model; the other
    ''' constructor replaces it with the caller's instance, which is then shared rather than copied.
    ''' </summary>
    Private m_ViolationModel As New Model.Violation
    Private m_ViolationCategory As String
    Private m_ShortDescription As String
    Private m_Description As String
    Private m_ReviewPeriod As Nullable(Of Int32)
    ''' <summary>
    ''' Held here and not in the wrapped model, so assigning a new list changes nothing that Model
    ''' returns.
    ''' </summary>
    Private m_ViolationPenalties As List(Of ViolationPenalty)

    Private m_IsActive As Boolean
    Private m_IsViolationEditable As Boolean

    Private m_IsChecked As Boolean
    ''' <summary>
    ''' Raised on every IsChecked assignment, even when the value is unchanged, with the new value
    ''' passed along.
    ''' </summary>
    Public Event IsCheckedChanged(Sender As Violation, IsChecked As Boolean)


    Public Sub New()

    End Sub

    Public Sub New(ViolationModel As Model.Violation)
        m_ViolationModel = ViolationModel
    End Sub

    Public ReadOnly Property ID As Int32
        Get
            Return m_ViolationModel.ID
        End Get
    End Property

    Public ReadOnly Property IdDisplay As String
        Get
            Return m_ViolationModel.IdDisplay
        End Get
    End Property

    Public Property ViolationCategory As String
        Get
            Return m_ViolationModel.Category
        End Get
        Set(value As String)
            m_ViolationModel.Category = value
            Me.RaisePropertyChanged("ViolationCategory")
        End Set
    End Property

    Public Property ShortDescription As String
        Get
            Return m_ViolationModel.ShortDescription
        End Get
        Set(value As String)
            m_ViolationModel.ShortDescription = value
            Me.RaisePropertyChanged("ShortDescription")
        End Set
    End Property

    Public Property Description As String
        Get
            Return m_ViolationModel.Description
        End Get
        Set(value As String)
            m_ViolationModel.Description = value
            Me.RaisePropertyChanged("Description")
        End Set
    End Property

    Public Property ReviewPeriod As Nullable(Of Int32)
        Get
            Return m_ViolationModel.ReviewPeriod
        End Get
        Set(value As Nullable(Of Int32))
            m_ViolationModel.ReviewPeriod = value
            Me.RaisePropertyChanged("ReviewPeriod")
        End Set
    End Property

    Public Property ViolationPenalties As List(Of ViolationPenalty)
        Get
            Return m_ViolationPenalties
        End Get
        Set(value As List(Of ViolationPenalty))
            m_ViolationPenalties = value
            Me.RaisePropertyChanged("ViolationPenalties")
        End Set
    End Property

    Public Property ViolationTypeId As Int32
        Get
            Return m_ViolationModel.ctViolationTypeID
        End Get
        Set(value As Int32)
            m_ViolationModel.ctViolationTypeID = value
            Me.RaisePropertyChanged("ViolationTypeId")
        End Set
    End Property

    Public ReadOnly Property ViolationTypeName As String
        Get
            Return m_ViolationModel.ViolationTypeName
        End Get
    End Property

    Public Property IsActive As Boolean
        Get
            Return m_ViolationModel.IsActive
        End Get
        Set(value As Boolean)
            m_ViolationModel.IsActive = value
            Me.RaisePropertyChanged("IsActive")
        End Set
    End Property

    Public ReadOnly Property IsActiveDisplay As String
        Get
            ' Derived text only, e.g. IsActive True gives "Enabled" and False gives "Disabled".
            Return If(Me.IsActive, "Enabled", "Disabled")
        End Get
    End Property


    Public ReadOnly Property Model As Model.Violation
        Get
            Return m_ViolationModel
        End Get
    End Property

    Public Property IsViolationEditable As Boolean
        Get
            Return m_IsViolationEditable
        End Get
        Set(value As Boolean)
            m_IsViolationEditable = value
            Me.RaisePropertyChanged("IsViolationEditable")
        End Set
    End Property

    Public Property IsChecked As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(value As Boolean)
            m_IsChecked = value
            Me.RaisePropertyChanged("IsChecked")
            ' The dedicated event fires after the generic notification, so handlers of either see
            ' the new value already stored.
            RaiseEvent IsCheckedChanged(Me, value)
        End Set
    End Property

    Public Property TipCode As String
        Get
            Return m_ViolationModel.TipCode
        End Get
        Set(value As String)
            m_ViolationModel.TipCode = value
            Me.RaisePropertyChanged("TipCode")
        End Set
    End Property

End Class
