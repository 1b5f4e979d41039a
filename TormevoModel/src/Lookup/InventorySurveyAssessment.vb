Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inventory Survey Assessment lookup value, as the view models read it.
    ''' </summary>
    Public Class InventorySurveyAssessment
        Inherits LookupBase
        Public Property IsPass As Boolean
    End Class
End Namespace
