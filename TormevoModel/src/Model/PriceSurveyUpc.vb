Namespace Tormevo.Model
    ''' <summary>
    ''' One UPC line of a price survey: the UPC and the price the vendor gives for it.
    ''' </summary>
    Public Class PriceSurveyUpc
        Inherits ModelBase

        Public Property PriceSurveyID As Integer
        Public Property UpcCode As String
        Public Property FoodSubcategoryID As Integer
        Public Property SurveyPrice As Decimal?
    End Class
End Namespace
