''' <summary>
''' Helpers for text values.
''' </summary>
Public Module StringExtensions

    ''' <summary>True when the text is Nothing or empty.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsEmpty(ByVal Value As String) As Boolean
        Return String.IsNullOrEmpty(Value)
    End Function

End Module
