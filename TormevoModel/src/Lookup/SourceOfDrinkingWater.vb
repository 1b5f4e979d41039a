Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Source Of Drinking Water lookup value, as the view models read it.
    ''' </summary>
    Public Class SourceOfDrinkingWater
        Inherits LookupBase
    End Class
End Namespace
