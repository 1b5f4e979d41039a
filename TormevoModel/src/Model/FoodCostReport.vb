Namespace Tormevo.Model

    ''' <summary>
    ''' Food cost report: result passed between the view models and the data services.
    ''' </summary>
    Public Class FoodCostReport

        Public Property ClinicID As Integer
        Public Property FoodCost As Decimal?
        Public Property ParticipantCount As Integer

    End Class

End Namespace
