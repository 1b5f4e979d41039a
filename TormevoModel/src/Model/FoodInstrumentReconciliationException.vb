Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument reconciliation exception record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentReconciliationException
        Inherits ModelBase

        Public Property ExceptionDate As Date
        Public Property PresentedFoodInstrumentTypeId As Integer
        Public Property PresentedSerialNumber As String
        Public Property PresentedVendorWicId As Integer
        Public Property ctFIReconciliationExceptionID As Integer

    End Class

End Namespace
