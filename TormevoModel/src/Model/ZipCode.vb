Namespace Tormevo.Model
    ''' <summary>
    ''' Zip Code record, as the view models read it.
    ''' </summary>
    Public Class ZipCode
    End Class
End Namespace
