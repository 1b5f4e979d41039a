Imports Tormevo.Model

''' <summary>
''' Screen that returns the inventory items issued to a family: it lists the family's items not yet
''' returned, collects the items checked and puts them back in the current location's warehouse.
''' </summary>
Public Class ReturnProductItem
    Inherits ViewModelBase

    Private m_ProductItems As List(Of ProductInventoryItemSearchResult)
    ''' <summary>
    ''' Defaults to today's date. If the user clears it, Validate rejects the return until a date is
    ''' entered again.
    ''' </summary>
    Private m_ActualReturnDate As Date? = TormevoDate.Today
    Private m_SelectedFamilySearchResult As FamilySearch_Result

    Public Sub New()
        ' The popup already exists here because auto-property initializers run before the
        ' constructor body. Picking a family in it calls OnSearchResultSelected.
        AddHandler ReturnProductItemFamilySearchPopup.SelectedParticipant, AddressOf OnSearchResultSelected
    End Sub

    ''' <summary>The items checked as returned.</summary>
    Public ReadOnly Property CheckedProductItems As New ObservableCollection(Of ProductInventoryItemSearchResult)

    ''' <summary>Adds the row to the checked items when it is checked as issued, takes it off when not.</summary>
    Public Sub AddOrRemoveCheckedProductItem(ByVal Item As ProductInventoryItemSearchResult)
        If Item.IsIssuedProductItemChecked Then
            ' The Contains check stops a row from being added twice when it is checked again.
            ' Unchecking a row that is not in the list leaves the list as it is.
            If Not CheckedProductItems.Contains(Item) Then CheckedProductItems.Add(Item)
        Else
            CheckedProductItems.Remove(Item)
        End If
        RaisePropertyChanged("CheckedProductItems")
    End Sub

    ''' <summary>The items issued to the selected family and not returned yet.</summary>
    Public ReadOnly Property ProductItems As List(Of ProductInventoryItemSearchResult)
        Get
            Return m_ProductItems
        End Get
    End Property

    Public Property ActualReturnDate As Date?
        Get
            Return m_ActualReturnDate
        End Get
        Set(ByVal Value As Date?)
            m_ActualReturnDate = Value
            RaisePropertyChanged("ActualReturnDate")
        End Set
    End Property

    Public ReadOnly Property ReturnProductItemFamilySearchPopup As New ReserveProductItemFamilySearch

    Public Property SelectedFamilySearchResult As FamilySearch_Result
        Get
            Return m_SelectedFamilySearchResult
        End Get
        Set(ByVal Value As FamilySearch_Result)
            m_SelectedFamilySearchResult = Value
            ' SelectedFamilyID is raised too because it is derived from this field. Any
            ' assignment, even of the same family, reloads the list and drops the checked rows.
            RaisePropertyChanged("SelectedFamilySearchResult", "SelectedFamilyID")
            LoadProductItems()
        End Set
    End Property

    ''' <summary>0 when no family is chosen.</summary>
    Public ReadOnly Property SelectedFamilyID As Integer
        Get
            Return If(m_SelectedFamilySearchResult IsNot Nothing, m_SelectedFamilySearchResult.FamilyID, 0)
        End Get
    End Property

    Public ReadOnly Property FamilySearchCommand As ICommand
        Get
            ' A new command is created on each read. It only opens the family search popup.
            Return New RelayCommand(Sub(_O) ReturnProductItemFamilySearchPopup.ShowPopup = True)
        End Get
    End Property

    Public ReadOnly Property ReturnCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnReturn)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            ' Navigates back without returning anything or saving.
            Return New RelayCommand(Sub(_O) EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing))
        End Get
    End Property

    Private Sub OnSearchResultSelected(Participant As FamilySearch_Result)
        ' Assigning through the property, rather than the field, triggers the reload of that
        ' family's issued items.
        SelectedFamilySearchResult = Participant
        ReturnProductItemFamilySearchPopup.ShowPopup = False
        PostStatusMessage(StringTable.ProductInventory.InformationalMessages.FamilySelectedSuccess)
    End Sub

    ''' <summary>Lists the family's items not yet returned, each to be returned in the quantity issued.</summary>
    Private Sub LoadProductItems()
        ' Clearing first means rows checked for an earlier family cannot be returned against the
        ' new one.
        CheckedProductItems.Clear()
        ' With no family, an empty list is used so the loop and Count below still work. Otherwise
        ' each currently issued item becomes a row that is handed this view model.
        m_ProductItems = If(SelectedFamilyID = 0, New List(Of ProductInventoryItemSearchResult),
            ProductItemIssuance.GetItemsCurrentlyIssued(SelectedFamilyID).ConvertAll(Function(_I) New ProductInventoryItemSearchResult(_I, Me)))
        For Each item In m_ProductItems
            ' Each row starts at the full issued quantity. For example, 2 issued starts at 2, and
            ' the user may lower it to 1.
            item.QuantityToModify = item.ItemQuantityIssued
        Next
        ' The message appears only when a family is chosen but has nothing outstanding. Having no
        ' family stays silent.
        If SelectedFamilyID <> 0 AndAlso m_ProductItems.Count = 0 Then PostStatusMessage(StringTable.ProductInventory.ReturnProductItem.InformationalMessages.NoProductToIssueFound)
        RaisePropertyChanged("ProductItems", "CheckedProductItems")
    End Sub

    ''' <summary>
    ''' Puts each checked item back in stock at the current location's warehouse, as the transaction
    ''' type it was issued with, and records its issuance as returned on the actual return date.
    ''' </summary>
    Private Sub OnReturn(ByVal value As Object)
        ' Nothing is changed in stock or saved unless every check in Validate passes.
        If Not Validate() Then Return
        Dim Warehouse As Warehouse = Warehouse.GetLoggedInWarehouse()
        Dim ReturnedInventoryTransaction As InventoryTransaction = Nothing
        ' The loop runs over a copy, so changes to the bound collection cannot break it.
        For Each productItem As ProductInventoryItemSearchResult In CheckedProductItems.ToList()
            ' A row without an issuance ID looks up issuance 0.
            Dim Issuance As ProductItemIssuance = ProductItemIssuance.GetProductItemIssuance(productItem.ProductIssuanceID.GetValueOrDefault())
            ' The return uses the transaction type of the transaction that issued the item.
            Dim IssuedTransactionType As New Tormevo.Model.Lookup.TransactionType With {.ID = InventoryTransaction.GetInventoryTransaction(Issuance.InventoryTransactionID).ctTransactionTypeID}
            ' The fourth argument is True when some family currently has this item reserved. The
            ' return is dated with ActualReturnDate.
            ReturnedInventoryTransaction = Warehouse.ReturnBreastPumpToInventory(IssuedTransactionType, Model.Item.GetItem(productItem.ItemID), productItem.QuantityToModify.Value,
                                                                                 InventoryTransaction.GetCurrentlyReservedFamilyID(productItem.ItemID) > 0, ActualReturnDate)
            Issuance.ActualReturnDate = ActualReturnDate
            Issuance.Save()
        Next
        ' Success is judged from the transaction returned for the last checked item. An ID above
        ' zero counts as stored.
        If ReturnedInventoryTransaction IsNot Nothing AndAlso ReturnedInventoryTransaction.ID > 0 Then
            PostStatusMessage(StringTable.ProductInventory.ReturnProductItem.InformationalMessages.ProductReturnSuccess)
            MyBase.PageIsDirty = False
            ' The reload clears the checked rows and lists only what is still issued.
            LoadProductItems()
        Else
            PostStatusMessage(StringTable.ProductInventory.ReturnProductItem.InformationalMessages.ErrorProductReturn)
        End If
    End Sub

    Private Function Validate() As Boolean
        ClearAllValidationErrors()
        ' Family, then checked rows, then date: only the first of these that fails is reported.
        ' Quantities are checked only when all three pass.
        If SelectedFamilyID = 0 Then
            AddValidationError("OnReturn", StringTable.ProductInventory.ValidationErrorMessages.ReturnFamilyRequired, MessageType.Erratum)
        ElseIf CheckedProductItems.Count = 0 Then
            AddValidationError("OnReturn", StringTable.ProductInventory.ValidationErrorMessages.ReturnProductItemsRequired, MessageType.Erratum)
        ElseIf Not ActualReturnDate.HasValue Then
            AddValidationError("OnReturn", StringTable.ProductInventory.ValidationErrorMessages.ReturnActualReturnDateRequired, MessageType.Erratum)
        Else
            For Each productItem As ProductInventoryItemSearchResult In CheckedProductItems
                ' Each bad row adds its own error. For example, with 2 issued, 0 fails the first
                ' test and 3 fails the second.
                If Not (productItem.QuantityToModify > 0) Then
                    AddValidationError("OnReturn", StringTable.ProductInventory.ValidationErrorMessages.ReturnCountGreaterThanZero, MessageType.Erratum)
                ElseIf productItem.QuantityToModify > productItem.ItemQuantityIssued Then
                    AddValidationError("OnReturn", StringTable.ProductInventory.ValidationErrorMessages.ReturnCountLessThanIssued, MessageType.Erratum)
                End If
            Next
        End If
        ' The error summary is shown only when at least one error was added.
        IsValidationErrorSummaryVisible = ValidationErrors.Count > 0
        Return ValidationErrors.Count = 0
    End Function
End Class
