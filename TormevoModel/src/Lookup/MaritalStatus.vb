Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Marital Status lookup value, as the view models read it.
    ''' </summary>
    Public Class MaritalStatus
        Inherits LookupBase
    End Class
End Namespace
