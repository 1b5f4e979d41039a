' Screen logic for reserving checked product inventory items for one selected family, all from a
' single warehouse. The constructor copies the checked items into a bindable collection, sets each
' quantity to 1 and checks that they share a warehouse. The family comes from a search popup whose
' selection event fills SelectedFamilySearchResult, which feeds the derived family properties.
' Reserve validates, calls the warehouse once per item, and navigates back only when every call
' returned a transaction. Quantity-change events and comment edits mark the page dirty, and both
' constructors subscribe to the quantity event, so Unload is needed to detach the handler.
Imports Tormevo.Model
Imports Tormevo.Framework.ViewModels
Imports Tormevo.Framework.Model
Imports Tormevo.Data
Imports Tormevo.Common
Imports Tormevo.Clinic.ViewModel.Events
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Framework.Utility
Imports System.Linq
Imports System.Windows.Input
Imports System.Collections.ObjectModel
Public Class ReserveProductItem
    Inherits ViewModelBase

#Region "Private Members"

    ''' <summary>
    ''' The business-logic value the commands hand to the access checks: True, so the user's access
    ''' level alone decides, and a user without it meets the default access-not-granted state.
    ''' </summary>
    Private Const DefaultAccessNotGrantedMessage As Boolean = True
    Private m_ProductItemTobeDeleted As ProductInventoryItemSearchResult
    Private m_CheckedProductItems As Dictionary(Of String, ProductInventoryItemSearchResult)
    Private m_CheckedProductItemsToBeReserved As ObservableCollection(Of ProductInventoryItemSearchResult)
    Private m_SelectedProductItem As ProductInventoryItemSearchResult
    Private m_CurrentWarehouseID As Integer
    Private m_ExpectedReturnDate As Date?
    Private m_PrintLabelsPopup As PrintLabels
    Private m_ThreadedCommentsVM As ThreadedComments
    Private m_ReserveProductItemFamilySearchPopup As New ReserveProductItemFamilySearch
    Private m_SelectedFamilySearchResult As FamilySearch_Result
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Items arrive keyed by string. Only their values are used, copied into the reservable
    ''' collection by Initialize, which can throw before the event subscription below is made.
    ''' </summary>
    Public Sub New(ByVal CheckedProductItems As Dictionary(Of String, ProductInventoryItemSearchResult))

        ' Set the ViewModel properties
        m_CheckedProductItems = CheckedProductItems
        Initialize()

        ' Subscribe for product item price and deposit quantity changes
        Dim PIItemSearchResultQuantityModifiedEvent As PIItemSearchResultQuantityModifiedEvent = EventAggregatorservice.EventService.GetEvent(Of PIItemSearchResultQuantityModifiedEvent)
        ' The handler runs on the UI thread because it sets PageIsDirty, which the view binds to.
        PIItemSearchResultQuantityModifiedEvent.Subscribe(AddressOf OnUpdateQuantities, ThreadOption.UIThread)


    End Sub

    ''' <summary>
    ''' This overload never runs Initialize, so there is no item collection, warehouse or popup
    ''' handler, and it immediately asks the navigation manager to go to the Dashboard.
    ''' </summary>
    Public Sub New()

        Dim NavMgrNavigateEvent As NavigationManagerNavigateEvent
        NavMgrNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)
        NavMgrNavigateEvent.Publish("Dashboard")

        ' Subscribe for product item price and deposit quantity changes
        Dim PIItemSearchResultQuantityModifiedEvent As PIItemSearchResultQuantityModifiedEvent = EventAggregatorservice.EventService.GetEvent(Of PIItemSearchResultQuantityModifiedEvent)
        PIItemSearchResultQuantityModifiedEvent.Subscribe(AddressOf OnUpdateQuantities, ThreadOption.UIThread)

    End Sub

    Public Overrides Sub Unload()

        ' Unsubscribe from product item price and deposit quantity changes
        Dim PIItemSearchResultQuantityModifiedEvent As PIItemSearchResultQuantityModifiedEvent = EventAggregatorservice.EventService.GetEvent(Of PIItemSearchResultQuantityModifiedEvent)
        ' Detaches the handler that either constructor attached; without this the event service
        ' keeps calling OnUpdateQuantities on a page that has left.
        PIItemSearchResultQuantityModifiedEvent.Unsubscribe(AddressOf OnUpdateQuantities)

        MyBase.Unload()
    End Sub

#End Region

#Region "Command Handlers"

    Public ReadOnly Property CancelCommand() As ICommand
        Get
            ' Each get builds a new command object. Cancel has no access check, so it is always
            ' executable.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property RemoveProductItemCommand() As ICommand
        Get
            ' Removal can run only while the user has update access to product item inventory; the
            ' command parameter is the row to remove.
            Return New RelayCommand(AddressOf OnRemoveProductItem, _
                                    Function()
                                        Return SecurityManager.HasUpdateAccess(SecurityItems.Inventory_Product_Item_Inventory, DefaultAccessNotGrantedMessage)
                                    End Function)
        End Get
    End Property

    Public ReadOnly Property FamilySearchCommand() As ICommand
        Get
            ' Opening the family search needs only read access, while reserving and removing need
            ' update access.
            Return New RelayCommand(AddressOf OnFamilySearch, _
                                    Function()
                                        Return SecurityManager.HasAccess(SecurityItems.Inventory_Product_Item_Inventory, DefaultAccessNotGrantedMessage)
                                    End Function)
        End Get
    End Property

    Public ReadOnly Property ReserveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnReserve, _
                                    Function()
                                        Return SecurityManager.HasUpdateAccess(SecurityItems.Inventory_Product_Item_Inventory, DefaultAccessNotGrantedMessage)
                                    End Function)
        End Get
    End Property

#End Region

#Region "Public Events"

    ''' <summary>
    ''' Raised after a fully successful reserve; carries no data and is left to the listener to act
    ''' on.
    ''' </summary>
    Public Event SetReRunSearchFlag()

#End Region

#Region "Public Properties"

    Public Property CheckedProductItemsToBeReserved() As ObservableCollection(Of ProductInventoryItemSearchResult)
        Get
            Return m_CheckedProductItemsToBeReserved
        End Get

        Set(ByVal Value As ObservableCollection(Of ProductInventoryItemSearchResult))
            m_CheckedProductItemsToBeReserved = Value
            RaisePropertyChanged("CheckedProductItemsToBeReserved")
        End Set
    End Property

    Public Property SelectedProductItem() As ProductInventoryItemSearchResult
        Get
            Return m_SelectedProductItem
        End Get

        Set(ByVal Value As ProductInventoryItemSearchResult)
            m_SelectedProductItem = Value
            RaisePropertyChanged("SelectedProductItem")
        End Set
    End Property

    Public Property ExpectedReturnDate() As Date?
        Get
            Return m_ExpectedReturnDate
        End Get

        Set(ByVal Value As Date?)
            m_ExpectedReturnDate = Value
            RaisePropertyChanged("ExpectedReturnDate")
        End Set
    End Property

    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            ' Created lazily on first read, so the three handlers are attached once; any comment
            ' add, edit or delete then marks the page dirty.
            If m_ThreadedCommentsVM Is Nothing Then
                m_ThreadedCommentsVM = New ThreadedComments()
                AddHandler m_ThreadedCommentsVM.CommentAdded, New ThreadedComments.CommentAddedEventHandler(AddressOf OnThreadedCommentAction)
                AddHandler m_ThreadedCommentsVM.CommentEdited, New ThreadedComments.CommentEditedEventHandler(AddressOf OnThreadedCommentAction)
                AddHandler m_ThreadedCommentsVM.CommentDeleted, New ThreadedComments.CommentDeletedEventHandler(AddressOf OnThreadedCommentAction)
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    Public Property PrintLabels() As PrintLabels
        Get
            Return m_PrintLabelsPopup
        End Get
        Set(ByVal Value As PrintLabels)
            m_PrintLabelsPopup = Value
            RaisePropertyChanged("PrintLabels")
        End Set
    End Property

    Public Property ReserveProductItemFamilySearchPopup() As ReserveProductItemFamilySearch
        Get
            Return m_ReserveProductItemFamilySearchPopup
        End Get
        Set(ByVal Value As ReserveProductItemFamilySearch)
            m_ReserveProductItemFamilySearchPopup = Value
            RaisePropertyChanged("ReserveProductItemFamilySearchPopup")
        End Set
    End Property

    Public ReadOnly Property SelectedFamilyWICID() As String
        Get
            If SelectedFamilySearchResult IsNot Nothing Then
                ' These derived values have no setters and change only when
                ' SelectedFamilySearchResult changes, which is why that setter raises
                ' notifications for all of them.
                Return SelectedFamilySearchResult.WicID
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedFamilyID() As Integer
        Get
            If SelectedFamilySearchResult IsNot Nothing Then
                Return SelectedFamilySearchResult.FamilyID
            Else
                ' 0 means no family is chosen, and Validate relies on that to report a missing
                ' family.
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedFamilyName() As String
        Get
            If SelectedFamilySearchResult IsNot Nothing Then
                ' For example, LastName "A" gives "A Family".
                Return SelectedFamilySearchResult.LastName + " Family"
            Else
                Return Nothing
            End If
        End Get
    End Property

    Private ReadOnly Property m_SelectedFamilyAddress() As Address
        Get
            ' Both the search result and its Family must be present, otherwise the address-based
            ' properties return Nothing.
            If SelectedFamilySearchResult IsNot Nothing AndAlso SelectedFamilySearchResult.Family IsNot Nothing Then
                Return SelectedFamilySearchResult.Family.GetCurrentPhysicalAddress
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedFamilyStreetAddress As String
        Get
            If m_SelectedFamilyAddress IsNot Nothing Then
                Dim TempString As String = m_SelectedFamilyAddress.StreetAddress1
                If Not String.IsNullOrEmpty(m_SelectedFamilyAddress.StreetAddress2) Then
                    TempString = TempString & ", " & m_SelectedFamilyAddress.StreetAddress2
                End If
                Return TempString
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedFamilyCityStateZip As String
        Get
            If m_SelectedFamilyAddress IsNot Nothing Then
                Dim TempString As String = m_SelectedFamilyAddress.City
                ' The state abbreviation and zip code are added together and only when State is
                ' set: city "A", state "B", zip "C" gives "A, B C", and with no State it gives
                ' just "A".
                If m_SelectedFamilyAddress.State IsNot Nothing Then
                    TempString = TempString & ", " & m_SelectedFamilyAddress.State.Abbreviation
                    TempString = TempString & " " & m_SelectedFamilyAddress.ZipCode
                End If
                Return TempString
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property SelectedFamilySearchResult() As FamilySearch_Result
        Get
            Return m_SelectedFamilySearchResult
        End Get
        Set(ByVal Value As FamilySearch_Result)
            m_SelectedFamilySearchResult = Value
            ' One call notifies the result itself and every property computed from it, so bound
            ' address, name, ID and WIC fields refresh together.
            RaisePropertyChanged("SelectedFamilySearchResult", "SelectedFamilyStreetAddress", "SelectedFamilyCityStateZip", "SelectedFamilyName", "SelectedFamilyID", "IsFamilySearchResultSelected", "SelectedFamilyWICID")
        End Set
    End Property

    Public ReadOnly Property IsFamilySearchResultSelected() As Boolean
        Get
            Return (SelectedFamilySearchResult IsNot Nothing)
        End Get
    End Property

#End Region

#Region "Eventhandlers"

    Private Sub OnThreadedCommentAction(ByVal commentItem As CommentItem)
        MyBase.PageIsDirty = True
    End Sub

    Private Sub OnUpdateQuantities(ByVal param As Object)
        MyBase.PageIsDirty = True
    End Sub

#End Region

#Region "Private Methods"

    Private Sub Initialize()

        ' Set the page level Help for this view
        MyBase.HelpLink = Help.Search_Product_Inventory

        'create the collection for result items to be reserved
        If m_CheckedProductItemsToBeReserved Is Nothing OrElse m_CheckedProductItemsToBeReserved.Count = 0 Then
            ' The collection is created only when it is missing or empty, so the copy below always
            ' adds into an empty collection here.
            m_CheckedProductItemsToBeReserved = New ObservableCollection(Of ProductInventoryItemSearchResult)
        End If

        'load the result items to be reserved into the member collection
        If m_CheckedProductItems IsNot Nothing Then
            ' Only the dictionary values are kept; the keys play no part in reservation.
            For Each item In m_CheckedProductItems
                m_CheckedProductItemsToBeReserved.Add(item.Value)
            Next

            If m_CheckedProductItemsToBeReserved IsNot Nothing AndAlso m_CheckedProductItemsToBeReserved.Count > 0 Then
                ' Preselects the first copied item so the view starts with a selected row.
                SelectedProductItem = m_CheckedProductItemsToBeReserved.ElementAt(0)
            End If

            'set the Quantity to modify for each ProductInventoryItem
            'currently only item can be transferred at a time
            For Each item As ProductInventoryItemSearchResult In CheckedProductItemsToBeReserved
                ' Every item starts at a quantity of 1, the value Validate compares against each
                ' item's available quantity.
                item.QuantityToModify = 1
            Next

            'Remember the WarehouseID once for convenience. 
            'Determine by catching ProductInventoryItemSearchResult(s) from different warehouses...
            Dim WarehouseIDs As List(Of Integer) = CheckedProductItemsToBeReserved.Select(Function(_Item) _Item.WarehouseID).Distinct().ToList()
            If WarehouseIDs.Count() = 1 Then
                m_CurrentWarehouseID = WarehouseIDs(0)
                ' A lone ID of 0 is treated as unpopulated and aborts construction.
                If m_CurrentWarehouseID = 0 Then
                    Throw New Exception("m_CurrentWarehouseID was not populated in construction of ReserveProductItem vm.")
                End If
            ElseIf WarehouseIDs.Count() > 1 Then
                Throw New Exception("ReserveProductItem page constructed with Items from different warehouses.")
            Else
                ' An empty dictionary produces no IDs and also aborts construction; a Nothing
                ' dictionary skips all of these checks.
                Throw New Exception("ReserveProductItem page constructed with zero Items to Reserve.")
            End If
        End If

        ' Connects the popup's selection to this page. Without it, choosing a family in the popup
        ' would not reach SelectedFamilySearchResult.
        AddHandler ReserveProductItemFamilySearchPopup.SelectedParticipant, AddressOf OnSearchResultSelected

    End Sub

    Private Sub OnSearchResultSelected(Participant As FamilySearch_Result)
        SelectedFamilySearchResult = Participant
        ' Closes the popup once a family is taken.
        ReserveProductItemFamilySearchPopup.ShowPopup = False
        PostStatusMessage(StringTable.ProductInventory.InformationalMessages.FamilySelectedSuccess)
    End Sub

    Private Sub OnRemoveProductItem(ByVal Value As Object)

        ' Stored because the confirmation result arrives later in OnMessageBoxClosed, which needs
        ' to know which row to remove.
        m_ProductItemTobeDeleted = CType(Value, ProductInventoryItemSearchResult)

        ' The confirmation answer is routed to OnMessageBoxClosed; nothing is removed until the
        ' user presses OK.
        ShowMessageBox(StringTable.ProductItem.PromptMessages.ProductRemoval, _
                            "Remove Inventory Item", _
                            MessageBoxButton.OkCancel, _
                            MessageBoxImage.Question, _
                            AddressOf OnMessageBoxClosed, False)
    End Sub

    Private Sub OnMessageBoxClosed(ByVal e As MessageBoxButtonPressedEventArgs)

        Select Case e.Result
            Case MessageBoxResult.Ok
                ' Only the displayed collection changes. m_CheckedProductItems still holds the
                ' item, but Validate iterates the displayed collection.
                If m_ProductItemTobeDeleted IsNot Nothing Then
                    'remove deleted inventory item
                    m_CheckedProductItemsToBeReserved.Remove(m_ProductItemTobeDeleted)
                    'send alert that inventory item is deleted from deposit item list
                    PostStatusMessage(StringTable.ProductItem.InformationalMessages.ProductItemRemovalSuccess)
                    ' Raised in addition to the collection's own change notice, so bindings to the
                    ' property itself refresh as well.
                    RaisePropertyChanged("CheckedProductItemsToBeReserved")
                End If

            ' On Cancel the stored row stays set, and the next removal request replaces it.
            Case MessageBoxResult.Cancel 'do nothing

        End Select
    End Sub

    Private Sub OnFamilySearch(ByVal Obj As Object)
        ' The view shows the popup through this flag; OnSearchResultSelected clears it after a
        ' family is chosen.
        ReserveProductItemFamilySearchPopup.ShowPopup = True
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        Dim NavMgrNavigateBackEvent As NavigationManagerNavigateBackEvent
        NavMgrNavigateBackEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)
        ' Goes back without saving; PageIsDirty is left as it is, unlike the success path of
        ' OnReserve.
        NavMgrNavigateBackEvent.Publish(Nothing)
    End Sub

    ''' <summary>
    ''' After the Reserve of a Item, returns them to the Product Inventory List view.
    ''' </summary>
    ''' <param name="value">NONE</param>
    ''' <remarks>NONE</remarks>
    Private Sub OnReserve(ByVal value As Object)

        If Validate(UIFields.OnReserve) Then

            ' All items share this one warehouse, which Initialize established.
            Dim Warehouse As Warehouse = Warehouse.GetWarehouse(m_CurrentWarehouseID)

            ' Overwritten on each pass; AllReserved records whether every item was reserved.
            Dim ReservedInventoryTransaction As InventoryTransaction = Nothing
            Dim AllReserved As Boolean = True
            For Each productItem As ProductInventoryItemSearchResult In CheckedProductItemsToBeReserved
                ' A missing quantity is sent as 0.
                Dim QuantityToModify As Integer = If(productItem.QuantityToModify.HasValue, productItem.QuantityToModify.Value, 0)
                Dim CommentAdded As Boolean = m_ThreadedCommentsVM.SaveCommentThread(False)
                ' True only for an item whose IsSerialized is "Yes" and whose status is "Issued";
                ' this flag is passed to the warehouse call.
                Dim ModifyInventorySerializedItem = productItem.IsSerialized = "Yes" AndAlso productItem.InventoryStatusName = "Issued"
                ReservedInventoryTransaction = Warehouse.ReserveItemFromInventory(productItem.ItemID, QuantityToModify,
                                                                                    SelectedFamilyID, ThreadedCommentsVM.CommentThreadID,
                                                                                                                         ModifyInventorySerializedItem)
                ' One missing transaction or one ID of 0 or less anywhere in the loop makes the
                ' whole reserve count as failed, even though earlier items were already sent.
                If ReservedInventoryTransaction Is Nothing OrElse ReservedInventoryTransaction.ID <= 0 Then AllReserved = False
            Next

            'If everything went ok, then publish navigate back
            If AllReserved AndAlso ReservedInventoryTransaction IsNot Nothing AndAlso ReservedInventoryTransaction.ID > 0 Then
                PostStatusMessage(StringTable.ProductInventory.InformationalMessages.ReserveSuccess)

                ' Raised before the page is marked clean and before navigating back.
                RaiseEvent SetReRunSearchFlag()

                'Clear the PageIsDirty flag so the popup dialog does not activate when we navigate back to search page
                MyBase.PageIsDirty = False
                Dim NavMgrNavigateBackEvent As NavigationManagerNavigateBackEvent
                NavMgrNavigateBackEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)
                NavMgrNavigateBackEvent.Publish(Nothing)
            Else
                ' The page stays open and stays dirty, so the user can retry or cancel.
                PostStatusMessage(StringTable.ProductInventory.InformationalMessages.ReserveError)
            End If

        Else
            ' set error indicator to visible
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnPrintMailingAddress(ByVal param As Object)

        Dim address As Address = CType(param, Address)

        ' Labels are built only when the given address has no first street line; any other address
        ' does nothing here.
        If (address.StreetAddress1 Is Nothing) Or (String.IsNullOrEmpty(address.StreetAddress1)) Then
            'if no address is selected
            Dim lableList As New List(Of MailingLabel)()

            If ReserveProductItemFamilySearchPopup.SearchResults IsNot Nothing Then

                ' The family is taken from the popup's selected person, not from
                ' SelectedFamilySearchResult.
                Dim searchResult As FamilySearch_Result = ReserveProductItemFamilySearchPopup.SelectedPerson

                Try
                    Dim family As Family = Family.GetFamily(searchResult.FamilyID)
                    ' A label is added only for families whose preferred contact is "Mail" and who
                    ' have a physical address; otherwise the popup opens with an empty list.
                    If family.PreferredMethodOfContact.Name = "Mail" Then
                        If family.PhysicalAddress IsNot Nothing Then
                            lableList.Add(New MailingLabel() With {.MailingAddress = family.PhysicalAddress, .Name = String.Empty, .ContactLastName = family.ParentGuardian1.LastName, .ContactFirstName = family.ParentGuardian1.FirstName, .ContactTitle = String.Empty})
                        End If
                    End If

                Catch ex As Exception
                    ' Rethrows the exception to the caller, so any failure to load the family ends
                    ' this method before the popup is created.
                    Throw ex
                End Try

                Me.PrintLabels = New PrintLabels(lableList, Me)
                Me.PrintLabels.ShowPopup = True
                ' The handler is attached to the new popup instance; each call creates a fresh
                ' PrintLabels and attaches it again.
                AddHandler Me.PrintLabels.PrintButtonPressed, AddressOf Me.OnPrintLabelsPopupClosed
            Else
                PostStatusMessage(StringTable.PrintLabels.InformationalMessages.PrintLabelsFailure)
            End If
        End If

    End Sub

    ''' <summary>handles close of print label popup</summary>
    Private Sub OnPrintLabelsPopupClosed()
        PostStatusMessage(StringTable.ProductInventory.InformationalMessages.MailingLabel)
    End Sub

#End Region

#Region "Validations"

    Private Enum UIFields As Integer
        OnReserve = 0
    End Enum

    ''' <summary>
    ''' Clears earlier errors first, so the result reflects only this run's checks.
    ''' </summary>
    Private Function Validate(ByVal PropertyName As UIFields) As Boolean

        ClearAllValidationErrors()

        If PropertyName = UIFields.OnReserve Then
            ' Check if user has selected a Family 
            If Me.SelectedFamilyID = 0 Then
                AddValidationError(PropertyName.ToString, StringTable.ProductInventory.ValidationErrorMessages.ReserveFamilyRequired, MessageType.Erratum)

            ElseIf (m_CheckedProductItemsToBeReserved Is Nothing) OrElse (m_CheckedProductItemsToBeReserved.Count = 0) Then
                AddValidationError(PropertyName.ToString, StringTable.ProductInventory.ValidationErrorMessages.ReserveProductItemsRequired, MessageType.Erratum)

            ElseIf (Me.ExpectedReturnDate.HasValue AndAlso (Me.ExpectedReturnDate < TormevoDate.Today)) Then
                AddValidationError(PropertyName.ToString, StringTable.ProductInventory.ValidationErrorMessages.PastReturnDate, MessageType.Erratum)

            Else
                'check if the quantity to modify is less than the available quantity OR 0 
                For Each pii As ProductInventoryItemSearchResult In m_CheckedProductItemsToBeReserved
                    If (pii.QuantityToModify <= 0) Then
                        AddValidationError(PropertyName.ToString, StringTable.ProductInventory.ValidationErrorMessages.ReserveCountGreaterThanZero, MessageType.Erratum)

                    ElseIf (pii.QuantityToModify > pii.InventoryStatusQuantity) Then
                        AddValidationError(PropertyName.ToString, StringTable.ProductInventory.ValidationErrorMessages.ReserveCountLessAvailable, MessageType.Erratum)

                    ElseIf (pii.ProductModel.ProductType.IsBreastPump OrElse pii.ProductModel.ProductType.IsBreastPumpSupplies) Then
                        AddValidationError(PropertyName.ToString, StringTable.ProductInventory.ValidationErrorMessages.BreastPumpError, MessageType.Erratum)

                    End If
                Next
            End If
        End If
        ' The return value and the visibility of the error summary both come from the final error
        ' count.
        If (ValidationErrors.Count = 0) Then
            ' set error indicator to invisible
            IsValidationErrorSummaryVisible = False
            Return True
        Else
            ' set error indicator to visible
            IsValidationErrorSummaryVisible = True
            Return False
        End If
    End Function

#End Region

End Class

''' <summary>
''' The family search used by the reserve page, adding a ShowPopup flag that the view binds to.
''' </summary>
Public Class ReserveProductItemFamilySearch
    Inherits FamilySearch

    Public Sub New()
        ' Passes True and False to the base FamilySearch constructor, which decides what they
        ' control.
        MyBase.New(True, False)
    End Sub

    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal Value As Boolean)
            m_ShowPopup = Value
            ' The notification lets the view open or close the popup as soon as the flag changes.
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

End Class
