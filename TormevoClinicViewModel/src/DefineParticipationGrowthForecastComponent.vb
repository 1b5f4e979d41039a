''' <summary>
''' Screen that defines a participation growth forecast component.
''' </summary>
Public Class DefineParticipationGrowthForecastComponent
    Inherits ViewModelBase

    ''' <summary>A new component (MaintainForecastComponents' add opens the view by name).</summary>
    Public Sub New()
        Me.New(New Model.ForecastComponentParticipationGrowth())
    End Sub

    ''' <summary>Opens the component for editing.</summary>
    Public Sub New(ByVal ForecastComponent As Model.ForecastComponentParticipationGrowth)
        Me.ForecastComponent = ForecastComponent
    End Sub

    ''' <summary>The component edited.</summary>
    Public ReadOnly Property ForecastComponent As Model.ForecastComponentParticipationGrowth
End Class
