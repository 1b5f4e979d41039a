''' <summary>
''' A nutrition education topic with the contacts it was taught in.
''' </summary>
Public Class NutritionEducationTopicVM
    Inherits ViewModelBase
        Public Property NutritionEducationContactV As Object
End Class
