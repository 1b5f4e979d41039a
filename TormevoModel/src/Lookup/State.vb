Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' State lookup value, as the view models read it.
    ''' </summary>
    Public Class State
        Inherits LookupBase
        Implements IComparable

        Public Property Abbreviation As String
        Public Property FIPSCode As String

        ''' <summary>The state's code (its abbreviation), as the county lists show it; Nothing for no state.</summary>
        Public Shared Widening Operator CType(State As State) As String
            Return If(State Is Nothing, Nothing, State.Abbreviation)
        End Operator

        ''' <summary>States sort by their code (abbreviation).</summary>
        Public Function CompareTo(Other As Object) As Integer Implements IComparable.CompareTo
            Dim _Other = TryCast(Other, State)
            Return String.Compare(Abbreviation, If(_Other Is Nothing, Nothing, _Other.Abbreviation), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class
End Namespace
