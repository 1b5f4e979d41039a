Namespace Tormevo.Model

    ''' <summary>
    ''' How a monthly formula prescription is handed out to an infant month by month: for each month of
    ''' age from the infant's age now until the infant turns twelve months (and not past the end of the
    ''' infant's certification), the reconstituted fluid ounces prescribed and the cans that hold them
    ''' (rounded up). With a food age category given, only the months of age in its range get formula.
    ''' </summary>
    Public Class FormulaCalculation

        ''' <summary>The last month of age (exclusive) infant formula is prescribed for.</summary>
        Public Const FormulaEndsAtAgeInMonths As Integer = 12

        Public Property FoodSubcategory As FoodSubcategory
        Public Property PrescribedQuantity As Decimal
        ''' <summary>How much formula the infant is given (FormulaGivenAmount lookup ID) the prescription was made for.</summary>
        Public Property FormulaGivenAmountID As Integer
        Public Property FormulaDistributions As List(Of FormulaDistribution)
        ''' <summary>The total of the months' quantities, as shown.</summary>
        Public Property CalculationSummary As String

        Public Sub New(Infant As Child, InfantsCertification As Certification, FoodSubcategory As FoodSubcategory, PrescribedQuantity As Decimal, FormulaGivenAmountID As Integer, AgeInMonths As Integer)
            Me.New(Infant, InfantsCertification, FoodSubcategory, PrescribedQuantity, FormulaGivenAmountID, AgeInMonths, Nothing)
        End Sub

        Public Sub New(Infant As Child, InfantsCertification As Certification, FoodSubcategory As FoodSubcategory, PrescribedQuantity As Decimal, FormulaGivenAmountID As Integer, AgeInMonths As Integer, GivenFoodAgeCategory As Lookup.FoodAgeCategory)
            Me.FoodSubcategory = FoodSubcategory
            Me.PrescribedQuantity = PrescribedQuantity
            Me.FormulaGivenAmountID = FormulaGivenAmountID
            FormulaDistributions = New List(Of FormulaDistribution)
            If Infant Is Nothing OrElse FoodSubcategory Is Nothing Then Return
            Dim certificationEnd As Date? = If(InfantsCertification Is Nothing, CType(Nothing, Date?), InfantsCertification.EndDate)
            For month As Integer = Math.Max(AgeInMonths, 0) To FormulaEndsAtAgeInMonths - 1
                Dim monthDate = Infant.DateOfBirth.AddMonths(month)
                If certificationEnd.HasValue AndAlso certificationEnd.Value <> Date.MinValue AndAlso monthDate.Date > certificationEnd.Value.Date Then Exit For
                Dim quantity As Decimal = PrescribedQuantity
                If GivenFoodAgeCategory IsNot Nothing AndAlso (month < GivenFoodAgeCategory.LowValue OrElse month > GivenFoodAgeCategory.HighValue) Then quantity = 0D
                Dim cans = FoodSubcategory.RoundUp(FoodSubcategory.ConvertToCans(quantity, monthDate, TormevoDateTime.Now))
                FormulaDistributions.Add(New FormulaDistribution With {.Month = month, .PrescribedQuantity = quantity, .CalculatedCans = cans})
            Next
            CalculationSummary = FoodSubcategory.ConvertToString(False, FormulaDistributions.Where(Function(d) d.CalculatedCans > 0).Sum(Function(d) d.PrescribedQuantity))
        End Sub

    End Class

    ''' <summary>One month of a formula calculation: the month of age, the fluid ounces prescribed and the cans.</summary>
    Public Class FormulaDistribution

        Public Property Month As Integer
        Public Property PrescribedQuantity As Decimal
        Public Property CalculatedCans As Integer

    End Class

End Namespace
