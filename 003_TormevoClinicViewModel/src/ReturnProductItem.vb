''' <summary>
''' Screen that returns product inventory items and collects the items checked.
''' </summary>
Public Class ReturnProductItem
    Inherits ViewModelBase

    ''' <summary>The items checked as returned.</summary>
    Public ReadOnly Property CheckedProductItems As New ObservableCollection(Of ProductInventoryItemSearchResult)

    ''' <summary>Adds the row to the checked items when it is checked as issued, takes it off when not.</summary>
    Public Sub AddOrRemoveCheckedProductItem(ByVal Item As ProductInventoryItemSearchResult)
        If Item.IsIssuedProductItemChecked Then
            If Not CheckedProductItems.Contains(Item) Then CheckedProductItems.Add(Item)
        Else
            CheckedProductItems.Remove(Item)
        End If
        RaisePropertyChanged("CheckedProductItems")
    End Sub
End Class
