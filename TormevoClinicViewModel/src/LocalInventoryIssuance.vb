' Lets a user draw formula from the local agency's stock and from other clinics' stock, alongside
' the current clinic's own stock, and turns those choices into stock issues, transfer requests and
' tasks. The outer view model builds one ProductInventoryHelper per formula in the wizard summary,
' and each of those builds one InventoryHelper per other warehouse it finds holding that product.
' Typed quantities travel upward through event aggregator events, which are published by the
' helpers' display-value setters and handled by the outer class. The handlers update the summary,
' mark the page dirty and enable the request command. Subscriptions are made in the constructor
' and released in Unload, and OnFormulaRequest, run by the popup command, posts the issues for
' every source row with a non-zero request.
Imports System.Text
Imports System.Windows.Input
Imports Tormevo.Common
Imports Tormevo.Framework.Exceptions.ExceptionManager
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class LocalInventoryIssuance : Inherits ViewModelBase

    ''' <summary>
    ''' Carries the formula row whose own-stock quantity changed; the outer handler pushes that
    ''' quantity into the wizard summary.
    ''' </summary>
    Public Class PIHelperRequestedQuantityUpdateEvent : Inherits CompositePresentationEvent(Of ProductInventoryHelper)
    End Class

    ''' <summary>
    ''' One formula row: resolves the product for a food subcategory, the current clinic's on-hand
    ''' count and the other sources holding the product. Its Requested is the amount taken from the
    ''' current clinic's own stock, checked against OnHand and read by RecalculateSummary and
    ''' CreateProductFromInventory.
    ''' </summary>
    Public Class ProductInventoryHelper : Inherits ViewModelBase

#Region "Ctor"

        ''' <summary>
        ''' All inventory lookups run here, so each construction performs several warehouse queries
        ''' before the row is usable.
        ''' </summary>
        Public Sub New(FoodSubCategory As FoodSubcategory)
            MyBase.New()
            m_FoodSubCategory = FoodSubCategory
            InitializeProductInventory()
        End Sub

#End Region

#Region "Model Properties"

        Private m_FoodSubCategory As FoodSubcategory
        Private m_Product As Model.Product
        Private m_Warehouse As Warehouse
        ''' <summary>
        ''' First item of the product; stays 0 when there is no product or the product has no items,
        ''' and that value is what CreateProductFromInventory sends.
        ''' </summary>
        Public ItemID As Integer

        Public ReadOnly Property FormulaName As String
            Get
                Return m_FoodSubCategory.Description
            End Get
        End Property

        Private m_Inventories As IList(Of InventoryHelper)
        ''' <summary>
        ''' Created on first use so InitializeProductInventory can add rows without separate setup.
        ''' </summary>
        Public ReadOnly Property Inventories As IList(Of InventoryHelper)
            Get
                If m_Inventories Is Nothing Then
                    m_Inventories = New List(Of InventoryHelper)
                End If
                Return m_Inventories
            End Get
        End Property


        ''' <summary>
        ''' Stays 0 when the current clinic has no warehouse, no row for the product, or a quantity
        ''' that is not positive.
        ''' </summary>
        Private m_OnHand As Integer
        Public ReadOnly Property OnHand As Integer
            Get
                Return m_OnHand
            End Get
        End Property

        Public ReadOnly Property IsEnabled As Boolean
            Get
                Return True
            End Get
        End Property


        Private m_Requested As Integer


        Public Property Requested As Integer
            Get
                Return m_Requested
            End Get
            Set(value As Integer)
                m_Requested = value
            End Set
        End Property

        Public ReadOnly Property Product As Model.Product
            Get
                Return m_Product
            End Get
        End Property

        Public ReadOnly Property FoodSubcategory As FoodSubcategory
            Get
                Return m_FoodSubCategory
            End Get
        End Property

        ''' <summary>
        ''' Concat is deferred, so the source rows' errors are gathered again each time the result
        ''' is enumerated.
        ''' </summary>
        Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
            Get
                Dim _ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType)) = MyBase.ValidationErrors

                For Each _inventoryHelper In Inventories
                    _ValidationErrors = _ValidationErrors.Concat(_inventoryHelper.ValidationErrors)
                Next
                Return _ValidationErrors
            End Get
        End Property

#End Region

#Region "Event Properties"

        Private m_RequestedQuantityDisplayValue As String
        Public Property RequestedQuantityDisplayValue As String
            Get
                Return m_RequestedQuantityDisplayValue
            End Get
            Set(value As String)
                m_RequestedQuantityDisplayValue = value
                ' Blank or whitespace text counts as 0; other text goes through CInt, which
                ' rounds, so "2.5" becomes 2 by round-half-to-even.
                Requested = If(Not String.IsNullOrWhiteSpace(value), CInt(value), 0)
                ' Validation, change notice and event all follow the parse, so the outer handler
                ' receives the new Requested even when it fails the check and the summary is
                ' updated anyway.
                Validate("RequestedQuantityDisplayValue")
                RaisePropertyChanged("RequestedQuantityDisplayValue")
                EventAggregatorservice.EventService.GetEvent(Of PIHelperRequestedQuantityUpdateEvent).Publish(Me)
            End Set
        End Property

        ''' <summary>
        ''' Re-runs the quantity check only when HasBeenValidated says it has not run, then cascades
        ''' the same pre-save check to each source row.
        ''' </summary>
        Public Overrides Sub CheckPreSaveValidation()
            ClearAllValidationErrors()
            If Not HasBeenValidated("RequestedQuantityDisplayValue") Then Validate("RequestedQuantityDisplayValue")

            For Each _inventory In Inventories
                _inventory.CheckPreSaveValidation()
            Next
        End Sub

#End Region

        Private Sub Validate(PropertyName As String)

            ClearValidationErrors(PropertyName)
            Select Case PropertyName
                Case "RequestedQuantityDisplayValue"
                    ' Example: OnHand 3 and Requested 5 gives an error naming the current clinic;
                    ' Requested 0 never errors, even with OnHand 0.
                    If Requested > OnHand And Requested > 0 Then
                        AddValidationError(PropertyName, String.Format(StringTable.Food.FoodInstrument.ValidationErrorMessages.RequestedQuantityGreaterThanOnHand, Tormevo.Model.Clinic.Current.ClinicName), MessageType.Erratum)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Steps run in this order: product and item, the agency warehouse's row, rows from clinics
        ''' under that agency, then the current clinic's own warehouse for OnHand. With no
        ''' associated product nothing is loaded, leaving Inventories empty and OnHand 0.
        ''' </summary>
        Private Sub InitializeProductInventory()
            m_Product = m_FoodSubCategory.GetAssociatedProduct

            If m_Product IsNot Nothing Then
                Dim _items = Model.Item.GetItems(m_Product.ID)
                If _items IsNot Nothing AndAlso _items.Count <> 0 Then
                    ItemID = _items(0).ID
                End If

                Dim _localAgencyWarehouse As Warehouse = Warehouse.GetWarehouseByLocalAgencyID(Tormevo.Model.Clinic.Current.LocalAgencyID)

                If _localAgencyWarehouse IsNot Nothing Then
                    ' The agency row is added whenever its warehouse has a row for the product,
                    ' even with zero quantity.
                    Dim _lahProductInventory = _localAgencyWarehouse.ProductInventories.FirstOrDefault(Function(_item) _item.ProductID = m_Product.ID)
                    If _lahProductInventory IsNot Nothing Then
                        Inventories.Add(New InventoryHelper(Tormevo.Model.Clinic.Current.LocalAgency, _lahProductInventory.QuantityOnHand))
                    End If
                Else
                    ' An unsaved placeholder carrying only the agency ID lets the clinic-wide
                    ' query below still run when the agency has no warehouse of its own.
                    _localAgencyWarehouse = New Warehouse
                    _localAgencyWarehouse.LocalAgencyID = Tormevo.Model.Clinic.Current.LocalAgencyID
                End If

                Dim _clinicInventory As IList(Of Model.ProductInventory) = _localAgencyWarehouse.GetProductInventoriesForAllClinicsByProductID(m_Product.ID)

                If _clinicInventory IsNot Nothing AndAlso _clinicInventory.Count <> 0 Then
                    For Each piInfo In _clinicInventory
                        ' Skips rows with no warehouse or clinic, and skips the current clinic so
                        ' it is never offered as a source for itself.
                        If piInfo.Warehouse IsNot Nothing AndAlso piInfo.Warehouse.Clinic IsNot Nothing AndAlso piInfo.Warehouse.ClinicID <> Tormevo.Model.Clinic.Current.ID Then
                            Inventories.Add(New InventoryHelper(piInfo.Warehouse.Clinic, piInfo.QuantityOnHand))
                        End If
                    Next
                End If


                m_Warehouse = Warehouse.GetWarehouseByClinicID(Tormevo.Model.Clinic.Current.ID)
                If m_Warehouse IsNot Nothing Then
                    Dim _clinicProductInventory = m_Warehouse.ProductInventories.FirstOrDefault(Function(_item) _item.ProductID = m_Product.ID)
                    ' Zero or negative stock leaves m_OnHand at 0.
                    If _clinicProductInventory IsNot Nothing AndAlso _clinicProductInventory.QuantityOnHand > 0 Then
                        m_OnHand = _clinicProductInventory.QuantityOnHand
                    End If
                End If

            End If
        End Sub

    End Class


    ''' <summary>
    ''' Carries the source row whose requested amount changed; the outer handler recomputes
    ''' CanRequest from it.
    ''' </summary>
    Public Class InventoryHelperRequestedQuantityUpdateEvent : Inherits CompositePresentationEvent(Of InventoryHelper)
    End Class

    ''' <summary>
    ''' One source, either the local agency or another clinic, for one product, holding its stock on
    ''' hand and the amount to transfer from it. The constructor chosen sets exactly one of
    ''' LocalAgency and Clinic.
    ''' </summary>
    Public Class InventoryHelper : Inherits ViewModelBase

#Region "Ctors"

        Public Sub New(LocalAgency As LocalAgency, CansOnHand As Integer)
            m_LocalAgency = LocalAgency
            m_OnHand = CansOnHand
        End Sub

        Public Sub New(Clinic As Tormevo.Model.Clinic, CansOnHand As Integer)
            m_Clinic = Clinic
            m_OnHand = CansOnHand
        End Sub

#End Region


#Region "Model Properties"

        Private m_OnHand As Integer
        Private m_Requested As Integer
        Private m_LocalAgency As LocalAgency
        Private m_Clinic As Tormevo.Model.Clinic

        Public ReadOnly Property Name As String
            Get
                ' Uses the clinic when no agency was given, which relies on the constructor having
                ' set one of the two.
                Return If(m_LocalAgency IsNot Nothing, m_LocalAgency.DisplayName, m_Clinic.DisplayName)
            End Get
        End Property

        ''' <summary>
        ''' Raises a change notice so the grid shows the reduced stock after OnFormulaRequest
        ''' subtracts a completed transfer.
        ''' </summary>
        Public Property OnHand As Integer
            Get
                Return m_OnHand
            End Get
            Set(value As Integer)
                m_OnHand = value
                RaisePropertyChanged("OnHand")
            End Set
        End Property


        ''' <summary>
        ''' Filled from the display value and set back to 0 by OnFormulaRequest after a successful
        ''' transfer.
        ''' </summary>
        Public Property Requested As Integer
            Get
                Return m_Requested
            End Get
            Set(value As Integer)
                m_Requested = value
            End Set
        End Property


        Public ReadOnly Property LocalAgency As LocalAgency
            Get
                Return m_LocalAgency
            End Get
        End Property

        Public ReadOnly Property Clinic As Tormevo.Model.Clinic
            Get
                Return m_Clinic
            End Get
        End Property

#End Region

#Region "Event Properties"
        Private m_RequestedQuantityDisplayValue As String
        Public Property RequestedQuantityDisplayValue As String
            Get
                Return m_RequestedQuantityDisplayValue
            End Get
            Set(value As String)
                m_RequestedQuantityDisplayValue = value
                ' Same parsing as the formula row: blank is 0 and decimals are rounded by CInt.
                Requested = If(Not String.IsNullOrWhiteSpace(value), CInt(value), 0)
                Validate("RequestedQuantityDisplayValue")
                EventAggregatorservice.EventService.GetEvent(Of InventoryHelperRequestedQuantityUpdateEvent).Publish(Me)
                RaisePropertyChanged("RequestedQuantityDisplayValue")
            End Set
        End Property
#End Region

        Private Sub Validate(PropertyName As String)

            ClearValidationErrors(PropertyName)
            Select Case PropertyName
                Case "RequestedQuantityDisplayValue"
                    ' Example: OnHand 4 and Requested 6 adds an error naming this source.
                    If Requested > OnHand And Requested > 0 Then
                        AddValidationError(PropertyName, String.Format(StringTable.Food.FoodInstrument.ValidationErrorMessages.RequestedQuantityGreaterThanOnHand, Name), MessageType.Erratum)
                    End If
            End Select
        End Sub

        Public Overrides Sub CheckPreSaveValidation()
            ClearAllValidationErrors()
            If Not HasBeenValidated("RequestedQuantityDisplayValue") Then Validate("RequestedQuantityDisplayValue")
        End Sub
    End Class

    ''' <summary>
    ''' Rows are built from Summary.Formulas before the subscriptions, so constructing the rows
    ''' publishes nothing that this instance hears. UIThread delivery runs the handlers on the UI
    ''' thread.
    ''' </summary>
    Sub New(Summary As FormulaWizardSummary)
        MyBase.New()
        m_Summary = Summary

        For Each _item In Summary.Formulas
            ProductInventories.Add(New ProductInventoryHelper(_item.FoodSubcategory))
        Next

        ' Example: two formulas with OnHand 0 and 3 give a count of 1, which selects the on-hand
        ' message.
        If ProductInventories.Where(Function(_Item) _Item.OnHand > 0).Count <> 0 Then
            DisplayMessage = StringTable.Food.FoodInstrument.InformationMessages.LocalInventoryQuantityOnHandMessage
        Else
            DisplayMessage = StringTable.Food.FoodInstrument.InformationMessages.LocalInventoryQuantityNotOnHandMessage
        End If

        EventAggregatorservice.EventService.GetEvent(Of PIHelperRequestedQuantityUpdateEvent).Subscribe(AddressOf OnProductInventoryRequestedQuantityUpdate, ThreadOption.UIThread)
        EventAggregatorservice.EventService.GetEvent(Of InventoryHelperRequestedQuantityUpdateEvent).Subscribe(AddressOf OnInventoryRequestedQuantityUpdate, ThreadOption.UIThread)
    End Sub

    ''' <summary>
    ''' Removes the same two handler delegates subscribed in the constructor so this instance stops
    ''' receiving quantity events once unloaded.
    ''' </summary>
    Public Overrides Sub Unload()
        EventAggregatorservice.EventService.GetEvent(Of PIHelperRequestedQuantityUpdateEvent).Unsubscribe(AddressOf OnProductInventoryRequestedQuantityUpdate)
        EventAggregatorservice.EventService.GetEvent(Of InventoryHelperRequestedQuantityUpdateEvent).Unsubscribe(AddressOf OnInventoryRequestedQuantityUpdate)
        MyBase.Unload()
    End Sub

    Private m_Summary As FormulaWizardSummary

    ''' <summary>
    ''' Copied onto every transfer request created by OnFormulaRequest.
    ''' </summary>
    Public Property FamilyID As Integer

#Region "Model Properties"

    Private m_DisplayMessage As String
    Public Property DisplayMessage As String
        Get
            Return m_DisplayMessage
        End Get
        Set(value As String)
            m_DisplayMessage = value
            RaisePropertyChanged("DisplayMessage")
        End Set
    End Property


    Private m_SelectedProductInventory As ProductInventoryHelper
    Public Property SelectedProductInventory As ProductInventoryHelper
        Get
            Return m_SelectedProductInventory
        End Get
        Set(value As ProductInventoryHelper)
            m_SelectedProductInventory = value
            RaisePropertyChanged("SelectedProductInventory")
        End Set
    End Property

    ''' <summary>
    ''' Starts False, so the popup command stays disabled until some source row has a positive
    ''' request.
    ''' </summary>
    Private m_CanRequest As Boolean = False
    Public Property CanRequest As Boolean
        Get
            Return m_CanRequest
        End Get
        Private Set(value As Boolean)
            m_CanRequest = value
            RaisePropertyChanged("CanRequest")
        End Set
    End Property

    Public ReadOnly Property LocalAgencyInventoryHeader As String
        Get
            Return String.Format("Inventory for {0}", Tormevo.Model.Clinic.Current.LocalAgency.LocalAgencyName)
        End Get
    End Property

    Private m_ProductInventories As IList(Of ProductInventoryHelper)
    Public ReadOnly Property ProductInventories As IList(Of ProductInventoryHelper)
        Get
            If m_ProductInventories Is Nothing Then
                m_ProductInventories = New List(Of ProductInventoryHelper)
            End If
            Return m_ProductInventories
        End Get
    End Property

    ''' <summary>
    ''' Warehouses found during a request: Item1 is a local agency ID, Item2 a clinic ID and Item3
    ''' the warehouse, with only one of the two IDs set per entry. Entries live as long as the view
    ''' model.
    ''' </summary>
    Private m_Warehouses As IList(Of Tuple(Of Integer?, Integer?, Warehouse))
    Private ReadOnly Property Warehouses As IList(Of Tuple(Of Integer?, Integer?, Warehouse))
        Get
            If m_Warehouses Is Nothing Then
                m_Warehouses = New List(Of Tuple(Of Integer?, Integer?, Warehouse))
            End If
            Return m_Warehouses
        End Get
    End Property

    Private m_CurrentWarehouse As Warehouse
    Public ReadOnly Property CurrentWarehouse As Warehouse
        Get
            Return m_CurrentWarehouse
        End Get
    End Property

    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim _ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType)) = MyBase.ValidationErrors
            For Each _productInventory In ProductInventories
                _ValidationErrors = _ValidationErrors.Concat(_productInventory.ValidationErrors)
            Next

            Return _ValidationErrors
        End Get
    End Property

#End Region

#Region "Model Functions"

    ''' <summary>
    ''' Pushes every row's own-stock amount, zeros included, so the summary matches all rows at
    ''' once.
    ''' </summary>
    Public Sub RecalculateSummary()
        For Each pih In ProductInventories
            m_Summary.UpdateLocalInventoryIssued(pih.FoodSubcategory.ID, pih.Requested)
        Next
    End Sub

    Private Sub OnInventoryRequestedQuantityUpdate(InventoryHelper As InventoryHelper)
        ' True when any source row of any formula has Requested above 0. Example: every row at 0
        ' except one clinic row at 2 gives True.
        CanRequest = ProductInventories.Where(Function(_ProductInventory) _ProductInventory.Inventories.Where(Function(_Inventory) _Inventory.Requested > 0).FirstOrDefault IsNot Nothing).FirstOrDefault IsNot Nothing
        PageIsDirty = True
    End Sub

    Private Sub OnProductInventoryRequestedQuantityUpdate(ProductInventoryHelper As ProductInventoryHelper)
        ' Only the own-stock amount reaches the summary here; amounts requested from other sources
        ' do not.
        m_Summary.UpdateLocalInventoryIssued(ProductInventoryHelper.FoodSubcategory.ID, ProductInventoryHelper.Requested)
        PageIsDirty = True
    End Sub

    ''' <summary>
    ''' Checks the cache by clinic ID first, then loads and caches. A clinic with no warehouse is
    ''' not cached, so it is queried again on every call.
    ''' </summary>
    Private Function GetWarehouseByClinicID(ClinicID As Integer) As Warehouse

        Dim _CurrentWarehouse As Warehouse = Nothing

        If Warehouses.Count <> 0 Then
            'Try out the tuple concept...
            _CurrentWarehouse = (From _Item In Warehouses Where _Item.Item2 = ClinicID Select _Item.Item3).FirstOrDefault
        End If

        If _CurrentWarehouse Is Nothing Then
            _CurrentWarehouse = Warehouse.GetWarehouseByClinicID(ClinicID)

            If _CurrentWarehouse IsNot Nothing Then
                Warehouses.Add(New Tuple(Of Integer?, Integer?, Warehouse)(Nothing, ClinicID, _CurrentWarehouse))
            End If
        End If

        Return _CurrentWarehouse

    End Function

    ''' <summary>
    ''' Same cache keyed by Item1. Clinic entries have a null Item1, and comparing null with an ID
    ''' is not True, so they never match here.
    ''' </summary>
    Private Function GetWarehouseByLocalAgencyID(LocalAgencyID As Integer) As Warehouse

        Dim _CurrentWarehouse As Warehouse = Nothing

        If Warehouses.Count <> 0 Then
            _CurrentWarehouse = (From _Item In Warehouses Where _Item.Item1 = LocalAgencyID Select _Item.Item3).FirstOrDefault
        End If

        If _CurrentWarehouse Is Nothing Then
            _CurrentWarehouse = Warehouse.GetWarehouseByLocalAgencyID(LocalAgencyID)
            If _CurrentWarehouse IsNot Nothing Then
                Warehouses.Add(New Tuple(Of Integer?, Integer?, Warehouse)(LocalAgencyID, Nothing, _CurrentWarehouse))
            End If
        End If

        Return _CurrentWarehouse
    End Function

    ''' <summary>
    ''' The current clinic's warehouse is the destination; without it nothing is issued and only the
    ''' clinic's name is reported. For each formula, each source row with a non-zero request is
    ''' issued from its own warehouse, recorded as a transfer request, turned into a task and
    ''' deducted from OnHand. The total is then issued once from the destination warehouse.
    ''' </summary>
    Private Sub OnFormulaRequest(NavigateTo As Object)
        Try
            Dim _NonConfiguredInventories As List(Of String) = New List(Of String)


            Dim _WarehouseLocalAgencyClinic As Warehouse = GetWarehouseByClinicID(Tormevo.Model.Clinic.Current.ID)

            If _WarehouseLocalAgencyClinic IsNot Nothing Then
                For Each _productInventory In ProductInventories
                    Dim _IssuedForLocalAgency As Integer = 0
                    For Each _inventory In _productInventory.Inventories.Where(Function(_Item) _Item.Requested <> 0)
                        Dim _Warehouse As Warehouse = Nothing
                        Dim _WarehouseName As String = Nothing

                        If _inventory.Clinic IsNot Nothing Then
                            _Warehouse = GetWarehouseByClinicID(_inventory.Clinic.ID)
                            _WarehouseName = _inventory.Clinic.ClinicName
                        ElseIf _inventory.LocalAgency IsNot Nothing Then
                            _Warehouse = GetWarehouseByLocalAgencyID(_inventory.LocalAgency.ID)
                            _WarehouseName = _inventory.LocalAgency.LocalAgencyName
                        End If

                        If _Warehouse IsNot Nothing Then
                            Try
                                ' A False result skips the request, the task, the running total
                                ' and the deduction for this row.
                                Dim _Success = _Warehouse.IssueProductFromInventory(_productInventory.Product.ID, _inventory.Requested, TransactionTypes.FoodLocalTransfer)

                                If _Success Then

                                    ' Example: an agency row of 2 and a clinic row of 3 that both
                                    ' succeed total 5, issued from the destination warehouse
                                    ' below.
                                    _IssuedForLocalAgency += _inventory.Requested

                                    'Create an InventoryTransferRequest
                                    Dim _InventoryTransferRequestProduct = New InventoryTransferRequestProduct With {.ProductID = _productInventory.Product.ID, .QuantityRequested = _inventory.Requested}
                                    Dim _InventoryTransferRequest = New Model.InventoryTransferRequest With {.FromWarehouseID = _Warehouse.ID, .ToWarehouseID = _WarehouseLocalAgencyClinic.ID, .RequestAppUserID = AppUser.LoggedInUser.ID, .RequestDate = TormevoDate.Today, .FamilyID = FamilyID, .ctInventoryTransferRequestStatusID = Model.InventoryTransferRequestStatus.RequestNew}

                                    _InventoryTransferRequest.InventoryTransferRequestProducts.Add(_InventoryTransferRequestProduct)

                                    ' Saved before the task is created so its ID can link the task
                                    ' to the request.
                                    _InventoryTransferRequest.Save()

                                    'Create task using the InventoryTransferRequest
                                    CreateNewTask(_Warehouse.ID, _inventory.Requested, _productInventory.FoodSubcategory, _InventoryTransferRequest.ID)

                                    ' Example: OnHand 10 with Requested 4 leaves 6 shown and a
                                    ' request of 0.
                                    _inventory.OnHand -= _inventory.Requested
                                    _inventory.Requested = 0


                                End If
                            Catch _InsufficientInventoryEx As Framework.Exceptions.InsufficientOnHandInventoryException
                                ' Exit Sub ends the whole request: the remaining rows, this
                                ' formula's offsetting issue and the final message are skipped,
                                ' while issues already posted stay.
                                PostStatusMessage(String.Format(StringTable.Food.FoodInstrument.InformationMessages.InventoryOperationFailed, _InsufficientInventoryEx.Message))
                                Exit Sub
                            End Try
                        Else

                            ' Sources whose warehouse cannot be found are collected for a single
                            ' message after the loops.
                            _NonConfiguredInventories.Add(_WarehouseName)
                        End If
                    Next

                    'Post product issuance used to 'pay for' the inventory that was requested for other local agencies or clinics
                    If _IssuedForLocalAgency <> 0 Then
                        ' One issue per formula from the destination, sized to the sum of this
                        ' formula's successful transfers.
                        _WarehouseLocalAgencyClinic.IssueProductFromInventory(_productInventory.Product.ID, _IssuedForLocalAgency, TransactionTypes.FoodMilkSpecial)
                    End If

                Next
            Else
                _NonConfiguredInventories.Add(Tormevo.Model.Clinic.Current.ClinicName)
            End If

            ' Example: names "A" and "B" build "A, B". The success message appears only when every
            ' source and the destination had a warehouse.
            If _NonConfiguredInventories.Count <> 0 Then
                Dim _message As New StringBuilder
                _message.Append(_NonConfiguredInventories(0))
                If _NonConfiguredInventories.Count > 1 Then
                    For _index As Integer = 1 To _NonConfiguredInventories.Count - 1
                        _message.Append(", " & _NonConfiguredInventories(_index))
                    Next
                End If
                PostStatusMessage(String.Format(StringTable.Food.FoodInstrument.InformationMessages.LocalAgencyOrClinicsRequiresWarehouseSetup, _message.ToString))
            Else
                PostStatusMessage(StringTable.Food.FoodInstrument.InformationMessages.FormulaRequestSuccess)
            End If


        Catch _ex As Exception
            ' Any other exception gives the general failure message; requests, tasks and issues
            ' already saved remain.
            PostStatusMessage(StringTable.Food.FoodInstrument.InformationMessages.FormulaRequestFail)
        End Try
    End Sub

    ''' <summary>
    ''' The task text holds the current clinic ID, subcategory description and quantity; the task is
    ''' linked to the source warehouse and its transfer request.
    ''' </summary>
    Private Sub CreateNewTask(WarehouseID As Integer, Quantity As Integer, FoodSubcategory As FoodSubcategory, InventoryTransferRequestID As Integer)
        Dim _WichTask = New WICTask
        With _WichTask
            .Description = String.Format(StringTable.Food.FoodInstrument.InformationMessages.InfantFormulaRequestWICTaskDescription, Tormevo.Model.Clinic.Current.ID, FoodSubcategory.Description, Quantity)
            .WICTaskTypeID = 28 'Warehouse Transfer
            .WarehouseID = WarehouseID
            .WICTaskPriorityLevelID = 2 'High
            .WICTaskStatusID = 1 'New
            .AssignmentDate = TormevoDate.Today
            .InventoryTransferRequestID = InventoryTransferRequestID
        End With
        Call WICTask.CreateNewTask(_WichTask)
    End Sub

    ''' <summary>
    ''' Adds one local issuance per formula whose own-stock request is non-zero. ClinicID is set
    ''' only when at least one such formula exists, and rows use ItemID, which may be 0.
    ''' </summary>
    Public Sub CreateProductFromInventory(ByRef FIParameter As FoodIssuanceParameter)

        Dim _RequestedProductInventories = ProductInventories.Where(Function(_Item) _Item.Requested <> 0)
        If _RequestedProductInventories IsNot Nothing AndAlso _RequestedProductInventories.Count <> 0 Then
            'Get the inventories that have been requested on the UI and issue from those warehouses
            FIParameter.ClinicID = Tormevo.Model.Clinic.Current.ID
            For Each _ProductInventory In _RequestedProductInventories
                FIParameter.ProductIssuanceLocalInventory.Add(New ProductInventoryTransportObject() With {.ProductID = _ProductInventory.Product.ID, .ItemID = _ProductInventory.ItemID, .Quantity = _ProductInventory.Requested, .TransactionType = TransactionTypes.FoodLocalIssuance})
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Has no checks of its own; it clears its errors and delegates to each formula row, which in
    ''' turn checks its source rows.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()

        ClearAllValidationErrors()
        For Each _productInventory In ProductInventories
            _productInventory.CheckPreSaveValidation()
        Next
    End Sub

#Region "Commands and their support functions and properties"

    Public ReadOnly Property PopupRequestCommand As ICommand
        Get
            ' A new command is built on each read; it can run only when the page is editable and
            ' CanRequest is True.
            Return New RelayCommand(AddressOf OnFormulaRequest, Function() Not PageIsReadOnly AndAlso CanRequest)
        End Get
    End Property

#End Region

End Class
