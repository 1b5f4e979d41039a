Namespace Tormevo.Model
    ''' <summary>
    ''' Upc Authorization record, as the view models read it.
    ''' </summary>
    Public Class UpcAuthorization
        Inherits ModelBase

        Public Property EndDate As Date
        Public Property IsDenied As Boolean
        Public Property StartDate As Date
        Public Property Upc As UPC
    End Class
End Namespace
