Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Potential Eligible Type lookup value, as the view models read it.
    ''' </summary>
    Public Class PotentialEligibleType
        Inherits LookupBase
    End Class
End Namespace
