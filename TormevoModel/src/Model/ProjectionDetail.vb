Namespace Tormevo.Model
    ''' <summary>
    ''' Projection Detail record, as the view models read it.
    ''' </summary>
    Public Class ProjectionDetail
    End Class
End Namespace
