Namespace Tormevo.Model
    ''' <summary>
    ''' Risk Contact Detail History Item record, as the view models read it.
    ''' </summary>
    Public Class RiskContactDetailHistoryItem

        Public Sub New()
        End Sub

        ''' <summary>A history row over that risk contact detail.</summary>
        Public Sub New(Detail As RiskContactDetail)
            RiskContactDetail = Detail
        End Sub

        ''' <summary>The risk contact detail the row shows.</summary>
        Public Property RiskContactDetail As RiskContactDetail

        ''' <summary>The detail's risk factor; Nothing without a detail.</summary>
        Public ReadOnly Property RiskFactor As RiskFactor
            Get
                Return If(RiskContactDetail Is Nothing, Nothing, RiskContactDetail.RiskFactor)
            End Get
        End Property

        ''' <summary>Whether the detail's risk is high.</summary>
        Public ReadOnly Property IsHighRisk As Boolean
            Get
                Return RiskContactDetail IsNot Nothing AndAlso RiskContactDetail.IsHighRisk
            End Get
        End Property

    End Class
End Namespace
