''' <summary>
''' Screen that searches product inventory and collects the items selected.
''' </summary>
Public Class SearchProductInventory
    Inherits ViewModelBase

    ''' <summary>The items selected in the results.</summary>
    Public ReadOnly Property SelectedProductItems As New ObservableCollection(Of ProductInventoryItemSearchResult)

    ''' <summary>Adds the row to the selected items when checked, takes it off when not.</summary>
    Public Sub AddOrRemoveSelectedProductItem(ByVal Item As ProductInventoryItemSearchResult, ByVal IsChecked As Boolean)
        If IsChecked Then
            If Not SelectedProductItems.Contains(Item) Then SelectedProductItems.Add(Item)
        Else
            SelectedProductItems.Remove(Item)
        End If
        RaisePropertyChanged("SelectedProductItems")
    End Sub
End Class
