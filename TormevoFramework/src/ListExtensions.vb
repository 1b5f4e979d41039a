Imports System.Runtime.CompilerServices

''' <summary>Changing lists by their items.</summary>
Public Module ListExtensions

    ''' <summary>Removes each of the items from the list (the first occurrence of each).</summary>
    <Extension()>
    Public Sub RemoveRange(Of T)(List As List(Of T), Items As IEnumerable(Of T))
        For Each item In Items.ToList()
            List.Remove(item)
        Next
    End Sub

End Module
