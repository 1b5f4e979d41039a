Namespace Tormevo.Model

    ''' <summary>
    ''' Works out the food classification (food package) that fits an individual: the food age
    ''' category of the individual's age on a day, and the classification of a WIC category, food age
    ''' category and formula amount.
    ''' </summary>
    Public Class FoodClassificationCalculation

        Private ReadOnly m_Individual As Individual
        Private ReadOnly m_Certification As Certification
        Private ReadOnly m_AsOf As Date

        ''' <summary>For the individual, under the certification, on the AsOf day (e.g. the first day to spend).</summary>
        Public Sub New(Individual As Individual, Certification As Certification, AsOf As Date)
            m_Individual = Individual
            m_Certification = Certification
            m_AsOf = AsOf
        End Sub

        ''' <summary>The food age category whose month range holds the individual's food age on the AsOf day; Nothing when none does.</summary>
        Public Function DetermineAgeCategory() As Lookup.FoodAgeCategory
            Dim months As Integer = New Age(m_Individual.DateOfBirth, m_AsOf).FoodAgeInMonths
            Return Lookup.FoodAgeCategory.GetFoodAgeCategories().FirstOrDefault(Function(c) c.LowValue <= months AndAlso months <= c.HighValue)
        End Function

        ''' <summary>The classification of the WIC category, food age category and formula given amount; Nothing when there is none.</summary>
        Public Shared Function GetFoodClassification(WicCategoryID As Integer, FoodAgeCategoryID As Integer, FormulaGivenAmountID As Integer, IsMotherOfMultiples As Boolean) As FoodClassification
            Return DataServicesFactory.GetFoodDataService().GetFoodClassification(WicCategoryID, FoodAgeCategoryID, FormulaGivenAmountID, IsMotherOfMultiples)
        End Function

    End Class

End Namespace
