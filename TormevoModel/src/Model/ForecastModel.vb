Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast model record, as the view models read it.
    ''' </summary>
    Public Class ForecastModel
        Inherits ModelBase

        Public Property Is798Model As Boolean
        Public Property Name As String

        Public Property StateAgencyID As Integer

        Public Sub New()
        End Sub

        ''' <summary>A new forecast model of the state agency.</summary>
        Public Sub New(StateAgencyID As Integer)
            Me.StateAgencyID = StateAgencyID
        End Sub

        Public Shared Function GetAllForecastModels(StateAgencyID As Integer) As List(Of ForecastModel)
            Return DataServicesFactory.GetFinanceDataService().GetAllForecastModels(StateAgencyID)
        End Function
    End Class

End Namespace
