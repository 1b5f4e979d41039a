Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Military Status lookup value, as the view models read it.
    ''' </summary>
    Public Class MilitaryStatus
        Inherits LookupBase
    End Class
End Namespace
