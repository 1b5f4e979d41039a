Namespace Tormevo.Model

    ''' <summary>
    ''' One EBT benefit activity: benefits issued to an account (the food instrument issued as EBT) or
    ''' voided from it, with the foods it moved.
    ''' </summary>
    Public Class EBTBenefitActivity
        Inherits ModelBase

        ''' <summary>The food instrument issued (Nothing for a void).</summary>
        Public Property FoodInstrument As FoodInstrument
        ''' <summary>True for benefits voided, False for benefits issued.</summary>
        Public Property IsVoid As Boolean
        Public Property ActivityDate As Date
        ''' <summary>The first day the benefits can be used.</summary>
        Public Property FirstUseDate As Date
        ''' <summary>The last day the benefits can be used.</summary>
        Public Property LastUseDate As Date
        ''' <summary>The foods and quantities the activity moved.</summary>
        Public Property Details As New List(Of FoodInstrumentDetail)

        ''' <summary>
        ''' Fills the summaries of the EBT benefits issued and voided in the participation month, one row a
        ''' food category (with its subcategories), quantities summed. The activities are not kept by state
        ''' agency, so the state agency doesn't narrow them.
        ''' </summary>
        Public Shared Sub GetEBTBenefitActivityDetails(Enrollments As List(Of CatHelper), Voids As List(Of CatHelper), Month As ParticipationMonth, StateAgencyID As Integer)
            Dim activities = DataServicesFactory.GetFoodDataService().GetEBTBenefitActivities(Month.StartDate, Month.EndDate)
            Enrollments.AddRange(Summarize(activities.Where(Function(a) Not a.IsVoid)))
            Voids.AddRange(Summarize(activities.Where(Function(a) a.IsVoid)))
        End Sub

        ''' <summary>The activities' foods summed by food category and subcategory.</summary>
        Private Shared Function Summarize(Activities As IEnumerable(Of EBTBenefitActivity)) As List(Of CatHelper)
            Dim bySubcategory = Activities.SelectMany(Function(a) If(a.Details, New List(Of FoodInstrumentDetail))).
                GroupBy(Function(d) d.FoodSubcategoryID).
                Select(Function(g) New With {.Subcategory = If(g.First().FoodSubcategory, FoodSubcategory.GetFoodSubcategory(g.Key)), .Quantity = g.Sum(Function(d) d.Quantity)}).
                Where(Function(s) s.Subcategory IsNot Nothing).ToList()
            Dim result As New List(Of CatHelper)
            For Each category In bySubcategory.GroupBy(Function(s) s.Subcategory.FoodCategoryID)
                Dim foodCategory = DataServicesFactory.GetFoodDataService().GetFoodCategory(category.Key)
                Dim total As Decimal = category.Sum(Function(s) s.Quantity)
                result.Add(New CatHelper With {.CategoryName = If(foodCategory Is Nothing, Nothing, foodCategory.Description),
                                               .CatQuantity = total, .DecimalCatQuantity = total, .DisplayOfCatQuantity = total.ToString(),
                                               .SubCats = category.Select(Function(s) New SubcatHelper With {.FoodSubCategory = s.Subcategory, .DisplayOfSubCatQuantity = s.Quantity.ToString()}).ToList()})
            Next
            Return result
        End Function

    End Class

End Namespace
