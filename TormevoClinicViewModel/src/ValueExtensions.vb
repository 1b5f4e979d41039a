''' <summary>
''' Emptiness, membership and merge tests on plain values and lists that the screens write as
''' extension calls, e.g. WicId.IsNotEmpty or StatusID.IsIn(3, 4).
''' </summary>
Module ValueExtensions

    ''' <summary>True when the text is neither Nothing nor empty.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsNotEmpty(Value As String) As Boolean
        Return Not String.IsNullOrEmpty(Value)
    End Function

    ''' <summary>True when the value is there.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsNotEmpty(Of T As Structure)(Value As T?) As Boolean
        Return Value.HasValue
    End Function

    ''' <summary>True when the value equals one of the given values.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsIn(Of T As Structure)(Value As T, ParamArray Values As T()) As Boolean
        Return Values IsNot Nothing AndAlso Values.Contains(Value)
    End Function

    ''' <summary>True when the value equals none of the given values.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsNotIn(Of T)(Value As T, Values As IEnumerable(Of T)) As Boolean
        Return Values Is Nothing OrElse Not Values.Contains(Value)
    End Function

    ''' <summary>Adds to the list each of the items that it does not hold yet, in their order.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub MergeRange(Of T)(List As IList(Of T), Items As IEnumerable(Of T))
        If Items Is Nothing Then Return
        For Each item In Items
            If Not List.Contains(item) Then List.Add(item)
        Next
    End Sub

End Module
