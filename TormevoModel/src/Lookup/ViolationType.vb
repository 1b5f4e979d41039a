Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Violation Type lookup value, as the view models read it.
    ''' </summary>
    Public Class ViolationType
        Inherits LookupBase

        Public Property IdDisplay As String
        Public Property ViolationTypeId As Integer
        Public Property ViolationCategory As String
    End Class
End Namespace
