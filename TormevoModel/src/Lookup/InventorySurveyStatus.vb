Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inventory Survey Status lookup value, as the view models read it.
    ''' </summary>
    Public Class InventorySurveyStatus
        Inherits LookupBase
    End Class
End Namespace
