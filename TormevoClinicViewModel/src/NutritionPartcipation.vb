''' <summary>
''' The participation of individuals in a nutrition education class being created.
''' </summary>
Public Class NutritionPartcipation
    Inherits ViewModelBase
        Public Property IndividualClassItem As Object
End Class
