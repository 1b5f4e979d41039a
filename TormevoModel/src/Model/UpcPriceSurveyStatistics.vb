Namespace Tormevo.Model

    ''' <summary>
    ''' What the submitted price surveys statewide say about a UPC: how many surveys there are, how
    ''' many list it (and price it), its average price and price per unit, the average price per
    ''' unit of the other items of its subcategory and of its category, and its wholesale price.
    ''' </summary>
    Public Class UpcPriceSurveyStatistics

        Public Property NumberOfPriceSurveysSubmitted As Integer
        Public Property NumberOfPriceSurveysContainingUpcPrice As Integer
        Public Property NumberOfPriceSurveysWithUpc As Integer
        Public Property AveragePrice As Decimal?
        Public Property AveragePricePerUnit As Decimal?
        Public Property AveragePricePerUnitOfOtherItemsInCategory As Decimal?
        Public Property AveragePricePerUnitOfOtherItemsInSubcategory As Decimal?
        Public Property WholesalePrice As Decimal?

    End Class

End Namespace
