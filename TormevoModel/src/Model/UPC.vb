Namespace Tormevo.Model
    ''' <summary>
    ''' UPC record, as the view models read it.
    ''' </summary>
    Public Class UPC
        Inherits ModelBase

        Public Property Code As String
        Public Property FoodSubcategory As FoodSubcategory
        Public Property lkPackageTypeID As Integer?
        Public Property PackageSize As Integer?
        Public Property BenefitQuantity As Integer?
        Public Property IsPLU As Boolean
        Public Property Description As String
        Public Property ShortDescription As String
        Public Property PackageUnitOfMeasure As Lookup.UnitOfMeasure
        Public Property FoodSubcategoryPricingTier As String
        Public Property IsGeneric As Boolean
        Public Property CodeLength As Length
        Public Property Manufacturer As Manufacturer
        Public Property ManufacturerID As Integer?
        Public Property IsRebateItem As Boolean
        Public Property CanApplyToWildcard As Boolean
        Public Property CanApplyToSubcat1 As Boolean
        Public Property FoodSubcategoryPricingTierID As Integer
        Public Property PackageType As Lookup.PackageType
        Public Property UPCPackageUnitOfMeasure As Lookup.UnitOfMeasure
        Public Property IsRequiredForPriceSurvey As PriceSurvey
        Public Property FoodSubcategoryID As Integer
        Public Property UPCAndDescription As String
    End Class
End Namespace
