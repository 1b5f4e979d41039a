Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Pregnancy Birth Result lookup value, as the view models read it.
    ''' </summary>
    Public Class PregnancyBirthResult
        Inherits LookupBase
    End Class
End Namespace
