Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Labor Medication lookup value, as the view models read it.
    ''' </summary>
    Public Class LaborMedication
        Inherits LookupBase
    End Class
End Namespace
