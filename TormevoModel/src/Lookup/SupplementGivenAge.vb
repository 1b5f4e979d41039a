Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Supplement Given Age lookup value, as the view models read it.
    ''' </summary>
    Public Class SupplementGivenAge
        Inherits LookupBase

        Public Property SupplementGivenAgeInWeeks As Integer
    End Class
End Namespace
