Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Manufacturer Type lookup value, as the view models read it.
    ''' </summary>
    Public Class ManufacturerType
        Inherits LookupBase
    End Class
End Namespace
