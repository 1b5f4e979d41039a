Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Immunization Status lookup value, as the view models read it.
    ''' </summary>
    Public Class ImmunizationStatus
        Inherits LookupBase
    End Class
End Namespace
