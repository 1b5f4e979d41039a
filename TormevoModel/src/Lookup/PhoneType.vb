Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Phone Type lookup value, as the view models read it.
    ''' </summary>
    Public Class PhoneType
        Inherits LookupBase
    End Class
End Namespace
