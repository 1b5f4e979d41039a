Namespace Tormevo.Model

    ''' <summary>
    ''' What every forecast component record (food cost inflation, rebate contract change, wait
    ''' list, ...) has: the ForecastComponent row that names it and gives its kind.
    ''' </summary>
    Public Class ForecastComponentBaseClass
        Inherits ModelBase

        Public Property ForecastComponentID As Integer
        Public Property ForecastComponent As ForecastComponent

        ''' <summary>The component's name, kept on its ForecastComponent.</summary>
        Public Property Name As String
            Get
                Return If(ForecastComponent Is Nothing, Nothing, ForecastComponent.Name)
            End Get
            Set(value As String)
                If ForecastComponent Is Nothing Then ForecastComponent = New ForecastComponent
                ForecastComponent.Name = value
            End Set
        End Property

    End Class

End Namespace
