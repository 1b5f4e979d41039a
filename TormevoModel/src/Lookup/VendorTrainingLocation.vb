Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor Training Location lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorTrainingLocation
        Inherits LookupBase
    End Class
End Namespace
