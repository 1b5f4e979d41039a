Namespace Tormevo.Model

    ''' <summary>
    ''' The food basket analyses of vendors: reads the analysis records (FoodBasketAnalyses).
    ''' </summary>
    Public NotInheritable Class FoodBasketAnalysis

        Private Sub New()
        End Sub

        ''' <summary>The food basket analysis of that ID; Nothing when there is none.</summary>
        Public Shared Function GetFoodBasketAnalysis(ID As Integer) As FoodBasketAnalyses
            Return DataServicesFactory.GetVendorDataService().GetFoodBasketAnalysis(ID)
        End Function

        ''' <summary>The vendor's food basket analyses.</summary>
        Public Shared Function GetFoodBasketAnalyses(VendorID As Integer) As List(Of FoodBasketAnalyses)
            Return DataServicesFactory.GetVendorDataService().GetFoodBasketAnalysesByVendorID(VendorID)
        End Function

    End Class

End Namespace
