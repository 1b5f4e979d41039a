Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Sanction Term lookup value, as the view models read it.
    ''' </summary>
    Public Class SanctionTerm
        Inherits LookupBase

        Public Property Days As Integer
    End Class
End Namespace
