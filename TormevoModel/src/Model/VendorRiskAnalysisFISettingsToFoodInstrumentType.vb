Namespace Tormevo.Model

    ''' <summary>
    ''' One food instrument type chosen in a risk analysis food-instrument setting: only
    ''' redemptions of the chosen types are analysed.
    ''' </summary>
    Public Class VendorRiskAnalysisFISettingsToFoodInstrumentType

        Public Property VendorRiskAnalysisFISettingsID As Integer
        Public Property FoodInstrumentTypeID As Integer

    End Class

    ''' <summary>One food subcategory a food instrument type of the risk analysis holds.</summary>
    Public Class VendorRiskAnalysisFITypeDetail

        Public Property FoodSubcategoryID As Integer
        Public Property Quantity As Decimal

    End Class

End Namespace
