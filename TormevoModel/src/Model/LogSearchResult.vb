Namespace Tormevo.Model
    ''' <summary>
    ''' Log Search Result record, as the view models read it.
    ''' </summary>
    Public Class LogSearchResult
        Inherits ModelBase
    End Class
End Namespace
