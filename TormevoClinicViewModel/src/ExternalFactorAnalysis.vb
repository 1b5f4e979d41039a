''' <summary>
''' Screen that defines an external factor analysis forecast component.
''' </summary>
Public Class ExternalFactorAnalysis
    Inherits ViewModelBase

    ''' <summary>A new component (MaintainForecastComponents' add opens the view by name).</summary>
    Public Sub New()
        Me.New(New Model.ForecastComponentExternalFactor())
    End Sub

    ''' <summary>Opens the component for editing.</summary>
    Public Sub New(ByVal ForecastComponent As Model.ForecastComponentExternalFactor)
        Me.ForecastComponent = ForecastComponent
    End Sub

    ''' <summary>The component edited.</summary>
    Public ReadOnly Property ForecastComponent As Model.ForecastComponentExternalFactor
End Class
