Namespace Tormevo.Model

    ''' <summary>
    ''' Age: data passed between the view models and the data services.
    ''' </summary>
    Public Class Age

        Public Property AgeInMonths As Integer
        Public Property FoodAgeInMonths As Integer

    End Class

End Namespace
