Namespace Tormevo.Model
    ''' <summary>
    ''' Price Survey Search record, as the view models read it.
    ''' </summary>
    Public Class PriceSurveySearch
        Public Property LocalAgencyIds As List(Of Integer)
        Public Property VendorID As Integer
        Public Property VendorWicId As String
        Public Property EffectiveDateFrom As String
        Public Property EffectiveDateTo As String
        Public Property SurveyDateFrom As String
        Public Property SurveyDateTo As String
        Public Property DaysSinceLastFoodBasketAnalysis As String
        Public Property DaysSinceLastPriceSurveySubmittal As String
        Public Property PriceSurveyStatusDisplayValue As String
        Public Property VendorAuthorizationStatusId As Integer
        Public Property PeerGroupId As Integer
        Public Property StoreTypeId As Integer
    End Class
End Namespace
