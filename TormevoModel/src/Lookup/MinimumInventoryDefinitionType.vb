Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Minimum Inventory Definition Type lookup value, as the view models read it.
    ''' </summary>
    Public Class MinimumInventoryDefinitionType
        Inherits LookupBase
    End Class
End Namespace
