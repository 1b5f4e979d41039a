''' <summary>
''' Helpers for optional (Nullable) values.
''' </summary>
Public Module NullableExtensions

    ''' <summary>True when the optional value holds nothing.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsEmpty(Of T As Structure)(ByVal Value As T?) As Boolean
        Return Not Value.HasValue
    End Function

End Module
