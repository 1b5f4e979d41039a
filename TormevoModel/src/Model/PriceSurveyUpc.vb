Namespace Tormevo.Model
    ''' <summary>
    ''' Price Survey Upc record, as the view models read it.
    ''' </summary>
    Public Class PriceSurveyUpc
    End Class
End Namespace
