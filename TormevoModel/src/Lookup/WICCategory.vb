Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' WICCategory lookup value, as the view models read it.
    ''' </summary>
    Public Class WICCategory
        Inherits LookupBase

        Public Property CategoryCode As String
    End Class
End Namespace
