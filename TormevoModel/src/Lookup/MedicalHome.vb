Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Medical Home lookup value, as the view models read it.
    ''' </summary>
    Public Class MedicalHome
        Inherits LookupBase
    End Class
End Namespace
