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
        ' Corrected values entered for the presented ones (by exception type 1/4, 2 and 3).
        Public Property UpdatedSerialNumber As String
        Public Property UpdatedVendorWicId As String
        Public Property UpdatedFoodInstrumentTypeId As String

        Public Shared Function GetFoodInstrumentReconciliationExceptionbyId(ID As Integer) As FoodInstrumentReconciliationException
            Return DataServicesFactory.GetFoodDataService().GetFoodInstrumentReconciliationExceptionbyId(ID)
        End Function

        ''' <summary>The exceptions of the serial number that was presented.</summary>
        Public Shared Function GetFIReconciliationExceptionBySerialNumber(SerialNumber As Integer) As List(Of FoodInstrumentReconciliationException)
            Return DataServicesFactory.GetFoodDataService().GetFIReconciliationExceptionBySerialNumber(SerialNumber.ToString())
        End Function

        ''' <summary>The number of exceptions (unmatched food instruments) dated from StartDate to EndDate, both included.</summary>
        Public Shared Function GetFIReconciliationExceptionByExceptionDate(StartDate As Date, EndDate As Date) As Integer
            Return DataServicesFactory.GetFoodDataService().GetFIReconciliationExceptionByExceptionDate(StartDate, EndDate).Count
        End Function

    End Class

End Namespace
