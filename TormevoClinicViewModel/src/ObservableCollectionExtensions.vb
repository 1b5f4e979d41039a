''' <summary>
''' List-style helpers the screens use on their observable collections.
''' </summary>
Public Module ObservableCollectionExtensions

    ''' <summary>Removes each of the given items (one change notification per item).</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub RemoveRange(Of T)(ByVal Collection As ObservableCollection(Of T), ByVal Items As IEnumerable(Of T))
        For Each _Item In Items.ToList()
            Collection.Remove(_Item)
        Next
    End Sub

    ''' <summary>A new observable collection holding the items in their order.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToObservableCollection(Of T)(ByVal Items As IEnumerable(Of T)) As ObservableCollection(Of T)
        Return New ObservableCollection(Of T)(Items)
    End Function

End Module
