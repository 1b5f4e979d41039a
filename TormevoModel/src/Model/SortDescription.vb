Namespace Tormevo.Model
    ''' <summary>
    ''' Sort Description record, as the view models read it.
    ''' </summary>
    Public Class SortDescription
    End Class
End Namespace
