''' <summary>
''' One outcome (infant or fetus) of a pregnancy on the pregnancy and postpartum control.
''' </summary>
Public Class PregOutcomeControlVM
    Inherits ViewModelBase

    Private ReadOnly m_Application As Model.Application
    Private ReadOnly m_PregnancyOutcome As Model.PregnancyOutcome
    Private ReadOnly m_Position As Integer
    Private ReadOnly m_InfantFetusCount As Integer
    Private ReadOnly m_DeliveryDate As Date?
    Private ReadOnly m_IsNewOutcome As Boolean
    Private ReadOnly m_LinkList As List(Of Model.Individual)
    Private ReadOnly m_HasLinkedChild As Boolean

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The row of an outcome: its 1-based Position among InfantFetusCount outcomes of the
    ''' delivery, whether it was added on the screen (IsNewOutcome), the infants it may be linked
    ''' to (LinkList) and whether it is linked to a child of the woman's family.
    ''' </summary>
    Public Sub New(ByVal Application As Model.Application, ByVal PregnancyOutcome As Model.PregnancyOutcome, ByVal Position As Integer, ByVal InfantFetusCount As Integer,
                   ByVal DeliveryDate As Date?, ByVal IsNewOutcome As Boolean, ByVal LinkList As List(Of Model.Individual), ByVal HasLinkedChild As Boolean)
        m_Application = Application
        m_PregnancyOutcome = PregnancyOutcome
        m_Position = Position
        m_InfantFetusCount = InfantFetusCount
        m_DeliveryDate = DeliveryDate
        m_IsNewOutcome = IsNewOutcome
        m_LinkList = If(LinkList, New List(Of Model.Individual))
        m_HasLinkedChild = HasLinkedChild
    End Sub

    Public ReadOnly Property PregnancyOutcome As Model.PregnancyOutcome
        Get
            Return m_PregnancyOutcome
        End Get
    End Property

    Public ReadOnly Property Position As Integer
        Get
            Return m_Position
        End Get
    End Property

    Public ReadOnly Property InfantFetusCount As Integer
        Get
            Return m_InfantFetusCount
        End Get
    End Property

    Public ReadOnly Property DeliveryDate As Date?
        Get
            Return m_DeliveryDate
        End Get
    End Property

    Public ReadOnly Property IsNewOutcome As Boolean
        Get
            Return m_IsNewOutcome
        End Get
    End Property

    ''' <summary>The infants this outcome may be linked to.</summary>
    Public ReadOnly Property LinkList As List(Of Model.Individual)
        Get
            Return m_LinkList
        End Get
    End Property

    Public ReadOnly Property HasLinkedChild As Boolean
        Get
            Return m_HasLinkedChild
        End Get
    End Property

    ''' <summary>The child the outcome is linked to; Nothing when none.</summary>
    Public ReadOnly Property ChildID As Integer?
        Get
            Return If(m_PregnancyOutcome Is Nothing, Nothing, m_PregnancyOutcome.ChildID)
        End Get
    End Property

    Public ReadOnly Property Child As Model.Child
        Get
            If m_PregnancyOutcome Is Nothing OrElse Not m_PregnancyOutcome.ChildID.HasValue Then Return Nothing
            If m_PregnancyOutcome.Child Is Nothing Then m_PregnancyOutcome.Child = Model.Child.LoadChild(m_PregnancyOutcome.ChildID.Value)
            Return m_PregnancyOutcome.Child
        End Get
    End Property

End Class
