Namespace Tormevo.Model
    ''' <summary>
    ''' Price Survey Search Result record, as the view models read it.
    ''' </summary>
    Public Class PriceSurveySearchResult
        Inherits ModelBase

        ''' <summary>
        ''' One row that PriceSurvey.SearchPriceSurveys returns. It holds the survey's own fields
        ''' plus the vendor's WIC ID, name, peer group, parent and store type for display.
        ''' </summary>
        Public Property VendorID As Integer
        Public Property SurveyDate As Date
        Public Property EffectiveDate As Date
        Public Property ExpirationDate As Date
        ''' <summary>
        ''' As in PriceSurvey, an ID below SubmittedStatusID (2) marks a survey that is not
        ''' submitted yet.
        ''' </summary>
        Public Property PriceSurveyStatusID As Integer
        Public Property UploadFilename As String
        Public Property PriceSurveyUpcs As List(Of PriceSurveyUpc)
        Public Property IsVendorSubmitted As Boolean
        Public Property FoodBasketAnalysisID As Integer?
        Public Property PriceSurveyStatus As Lookup.PriceSurveyStatus
        Public Property VendorWicId As String
        Public Property VendorName As String
        ''' <summary>
        ''' PriceSurveyStatusDisplay, DaysSinceLastFoodBasketAnalysis and IsVendorSubmittedDisplay
        ''' are Strings that hold shown text rather than values to compute with.
        ''' </summary>
        Public Property PriceSurveyStatusDisplay As String
        Public Property VendorPeerGroupName As String
        Public Property VendorParentName As String
        Public Property DaysSinceLastFoodBasketAnalysis As String
        Public Property VendorStoreTypeId As Integer
        Public Property VendorStoreTypeName As String
        Public Property IsVendorSubmittedDisplay As String
    End Class
End Namespace
