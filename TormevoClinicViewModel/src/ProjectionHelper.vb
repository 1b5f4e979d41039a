''' <summary>
''' Read-only view over one Tormevo.Model.Projection. Every property forwards to it on each
''' read and nothing is cached here, so screens always see what the wrapped projection returns
''' at that moment.
''' </summary>
Public Class ProjectionHelper
    ''' <summary>
    ''' The only state. Assigned once in the constructor and never replaced, so each helper reads
    ''' from the same projection for its whole life.
    ''' </summary>
    Private m_Projection As Tormevo.Model.Projection

    ''' <summary>
    ''' Projection must not be Nothing. It is stored as given, and every property below dereferences
    ''' it.
    ''' </summary>
    Public Sub New(ByVal Projection As Tormevo.Model.Projection)
        m_Projection = Projection
    End Sub

    Public ReadOnly Property ParticipationMonth() As Tormevo.Model.ParticipationMonth
        Get
            Return m_Projection.ParticipationMonth
        End Get
    End Property

    Public ReadOnly Property MonthDescription() As String
        Get
            Return m_Projection.MonthDescription
        End Get
    End Property

    ''' <summary>
    ''' Calls a method on the projection rather than reading a field, so each read runs that method
    ''' again and can return a different value.
    ''' </summary>
    Public ReadOnly Property IsMonthClosed() As Boolean
        Get
            Return m_Projection.IsMonthClosed()
        End Get
    End Property

    Public ReadOnly Property Current() As Tormevo.Model.ProjectionDetail
        Get
            Return m_Projection.Current
        End Get
    End Property

    Public ReadOnly Property Projected() As Tormevo.Model.ProjectionDetail
        Get
            Return m_Projection.Projected
        End Get
    End Property

    Public ReadOnly Property TargetedSpendingLevel() As Decimal
        Get
            ' The projection computes this on every read. The same holds for Variation,
            ' AdditionalParticipants and IncreasedCostPerParticipant below.
            Return m_Projection.TargetedSpendingLevel()
        End Get
    End Property

    Public ReadOnly Property Variation() As Decimal
        Get
            Return m_Projection.Variation()
        End Get
    End Property

    Public ReadOnly Property FundsToSpend() As Decimal
        Get
            Return m_Projection.FundsToSpend
        End Get
    End Property

    Public ReadOnly Property AdditionalParticipants() As Integer
        Get
            Return m_Projection.AdditionalParticipants()
        End Get
    End Property

    Public ReadOnly Property IncreasedCostPerParticipant() As Decimal
        Get
            Return m_Projection.IncreasedCostPerParticipant()
        End Get
    End Property
End Class
