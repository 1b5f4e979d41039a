Namespace Tormevo.Model
    ''' <summary>
    ''' Price Survey Search record, as the view models read it.
    ''' </summary>
    Public Class PriceSurveySearch
        ''' <summary>
        ''' PriceSurvey.SearchPriceSurveys hands this whole object unchanged to the vendor data
        ''' service, which applies the filters.
        ''' </summary>
        Public Property LocalAgencyIds As List(Of Integer)
        Public Property VendorID As Integer
        Public Property VendorWicId As String
        ''' <summary>
        ''' The four date bounds are plain Date, so a bound left unset stays Date.MinValue, which
        ''' the search treats as no bound.
        ''' </summary>
        Public Property EffectiveDateFrom As Date
        Public Property EffectiveDateTo As Date
        Public Property SurveyDateFrom As Date
        Public Property SurveyDateTo As Date
        Public Property DaysSinceLastFoodBasketAnalysis As Integer
        Public Property DaysSinceLastPriceSurveySubmittal As Integer
        ''' <summary>
        ''' Holds a PriceSurvey.PriceSurveyStatusesDisplay value as an Integer, where 0 (All)
        ''' searches every standing.
        ''' </summary>
        Public Property PriceSurveyStatusDisplayValue As Integer
        Public Property VendorAuthorizationStatusId As Integer
        Public Property PeerGroupId As Integer
        Public Property StoreTypeId As Integer
    End Class
End Namespace
