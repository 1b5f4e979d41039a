Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Price Survey Status lookup value, as the view models read it.
    ''' </summary>
    Public Class PriceSurveyStatus
        Inherits LookupBase
    End Class
End Namespace
