Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument rejection record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentRejection
        Inherits ModelBase

        Public Property RejectedDate As Date
        Public Property lkFIRejectedReasonID As Integer
        Public Property FoodInstrumentID As Integer

        ''' <summary>The latest rejection of the food instrument; Nothing when it was never rejected.</summary>
        Public Shared Function GetFoodInstrumentRejectionByFoodInstrumentID(FoodInstrumentID As Integer) As FoodInstrumentRejection
            Return GetFoodInstrumentRejectionsByFoodInstrumentID(FoodInstrumentID).OrderBy(Function(r) r.RejectedDate).LastOrDefault()
        End Function

        ''' <summary>Every rejection of the food instrument.</summary>
        Public Shared Function GetFoodInstrumentRejectionsByFoodInstrumentID(FoodInstrumentID As Integer) As List(Of FoodInstrumentRejection)
            Return DataServicesFactory.GetFoodDataService().GetFoodInstrumentRejectionsByFoodInstrumentID(FoodInstrumentID)
        End Function

    End Class

End Namespace
