''' <summary>
''' Screen that searches product inventory and collects the items selected.
''' </summary>
Public Class SearchProductInventory
    Inherits ViewModelBase

    ''' <summary>The products of the current warehouse, each with its items to tick.</summary>
    Public ReadOnly Property SearchResults As New ObservableCollection(Of ProductInventorySearchResult)

    ''' <summary>Lists the current warehouse's inventory with the items of each product.</summary>
    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Private Sub OnSearch(Obj As Object)
        SearchResults.Clear()
        SelectedProductItems.Clear()
        For Each _Result In Model.ProductInventorySearchResult.SearchWarehouseInventory(Model.Warehouse.GetLoggedInWarehouse().ID)
            Dim _Row As New ProductInventorySearchResult(_Result, Me)
            _Row.GetItems(Nothing)
            SearchResults.Add(_Row)
        Next
    End Sub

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

    ''' <summary>Reserves the selected items for a family (ReserveProductItem).</summary>
    Public ReadOnly Property ReserveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnReserve, Function(_O) SelectedProductItems.Count > 0)
        End Get
    End Property

    Private Sub OnReserve(Obj As Object)
        Dim _Items = Enumerable.Range(0, SelectedProductItems.Count).ToDictionary(Function(_N) CStr(_N), Function(_N) SelectedProductItems(_N))
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload With {.View = "ReserveProductItem", .ViewModel = New ReserveProductItem(_Items)})
    End Sub

    ''' <summary>Returns the items issued to a family (ReturnProductItem).</summary>
    Public ReadOnly Property ReturnCommand As ICommand
        Get
            Return New RelayCommand(Sub(_O) EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload With {.View = "ReturnProductItem", .ViewModel = New ReturnProductItem()}))
        End Get
    End Property
End Class
