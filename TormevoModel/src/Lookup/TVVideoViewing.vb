Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' TVVideo Viewing lookup value, as the view models read it.
    ''' </summary>
    Public Class TVVideoViewing
        Inherits LookupBase
    End Class
End Namespace
