Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Operator lookup value, as the view models read it.
    ''' </summary>
    Public Class [Operator]
        Inherits LookupBase

        Public Property Symbol As String

        ''' <summary>The configured operators (Configuration.Operators).</summary>
        Public Shared ReadOnly Property Operators As IList(Of [Operator])
            Get
                Return If(Configuration.Current.Operators, New List(Of [Operator]))
            End Get
        End Property
    End Class
End Namespace
