' Provides the page model for recording invoices against an inventory audit: adding, editing and
' removing invoices, choosing a formula or grocery supplier, and checking dates, supplier and
' quantity. Picking an audit detail reparents the working invoice and filters the invoice list,
' which is cached and rebuilt after each change. Edits go into a working invoice held by
' SelectedInventoryAuditInvoice, while InvoiceToEdit keeps the listed one. AddingItem is set
' around programmatic changes so that the validation handlers skip their checks. After each add,
' update or remove, the form is cleared and the page is marked dirty.
Imports Tormevo.Utilities.Interfaces
Imports System.Reflection
Imports System.Transactions
Imports Tormevo.ProxyService
Imports Tormevo.Clinic.ViewModel.Reports
Imports Tormevo.Model
Imports System.ComponentModel
Imports Tormevo.Utilities.Services
Imports Tormevo.Web.Common.Enums
Imports Microsoft.Practices.Composite
Imports Tormevo.Utilities.Events
Imports System.Windows
Imports System.Windows.Input
Imports PdfSharp.Pdf
Imports Tormevo.Clinic.ViewModel.Events
Imports iTextSharp.text
Imports Tormevo.Core.Logging

Public Class InventoryAuditInvoice
    Inherits InventoryAuditVM
    ''' <summary>
    ''' The two radio flags are kept mutually exclusive by both setters, and the page starts with
    ''' formula selected.
    ''' </summary>
    Private m_FormulaRadioValue As Boolean = True
    Private m_GroceryRadioValue As Boolean = False

    Public Sub New(ByVal InventoryAudit As InventoryAudit)
        MyBase.New(InventoryAudit)
        InvoiceHeader = "Add Invoice"
        GridHeader = "All Invoices"
    End Sub

    Public Property FormulaButtonIsChecked As Boolean
        Get
            Return m_FormulaRadioValue
        End Get
        Set(value As Boolean)
            If (Not Equals(m_FormulaRadioValue, value)) Then
                ' Only a True value is acted on, so a radio cannot be switched off directly; it
                ' clears only when the other one is checked.
                If value Then
                    m_FormulaRadioValue = value
                    m_GroceryRadioValue = False
                    ' The supplier of the other type is cleared, with AddingItem set so that
                    ' OnValidateInvoice does not flag the now empty supplier.
                    If m_SelectedInventoryAuditInvoice IsNot Nothing Then
                        AddingItem = True
                        SelectedInventoryAuditInvoice.SetSupplier(Nothing, Nothing)
                        AddingItem = False
                    End If
                    ' The checked and enabled names are raised because both flags changed.
                    RaisePropertyChanged("FormulaButtonIsChecked", "GroceryButtonIsChecked", "FormulaEnabled", "GroceryEnabled")
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mirrors FormulaButtonIsChecked so the view can enable only the supplier input that matches
    ''' the checked radio.
    ''' </summary>
    Public ReadOnly Property FormulaEnabled As Boolean
        Get
            Return m_FormulaRadioValue
        End Get
    End Property
    Public Property GroceryButtonIsChecked As Boolean
        Get
            Return m_GroceryRadioValue
        End Get
        Set(value As Boolean)
            If (Not Equals(m_GroceryRadioValue, value)) Then
                If value Then
                    m_GroceryRadioValue = value
                    m_FormulaRadioValue = False
                    If m_SelectedInventoryAuditInvoice IsNot Nothing Then
                        AddingItem = True
                        SelectedInventoryAuditInvoice.SetSupplier(Nothing, Nothing)
                        AddingItem = False
                    End If
                    RaisePropertyChanged("FormulaButtonIsChecked", "GroceryButtonIsChecked", "FormulaEnabled", "GroceryEnabled")
                End If
            End If
        End Set
    End Property
    Public ReadOnly Property GroceryEnabled As Boolean
        Get
            Return m_GroceryRadioValue
        End Get
    End Property

    ''' <summary>
    ''' This is a placeholder parent that has no model. It lets the working invoice keep a parent
    ''' while no audit detail is selected.
    ''' </summary>
    Dim EmptyInventoryAuditDetail As New InventoryAuditDetailVM(Nothing, Me)

    Private m_SelectedInventoryAuditDetail As InventoryAuditDetailVM
    Public Property SelectedInventoryAuditDetail() As InventoryAuditDetailVM
        Get
            Return m_SelectedInventoryAuditDetail
        End Get
        Set(ByVal value As InventoryAuditDetailVM)
            ' Reparents the working invoice. Because the getter never returns Nothing, this always
            ' reaches a live invoice.
            If (m_SelectedInventoryAuditDetail IsNot value) Then
                If value Is Nothing Then
                    m_SelectedInventoryAuditDetail = Nothing
                    ' The field is written directly here because GridHeader is raised in the
                    ' ProcessPropertyChanged call below.
                    m_GridHeader = "All Invoices"
                    SelectedInventoryAuditInvoice.ParentVM = EmptyInventoryAuditDetail
                Else
                    m_SelectedInventoryAuditDetail = value
                    GridHeader = "Invoices for " & m_SelectedInventoryAuditDetail.Description
                    SelectedInventoryAuditInvoice.ParentVM = m_SelectedInventoryAuditDetail
                End If
                ' The cached list is dropped so the next read of InventoryAuditInvoices is
                ' filtered by the new detail.
                m_InventoryAuditInvoices = Nothing
                ' Copies the ID of the invoice's detail, read after reparenting, into the
                ' invoice's own foreign key field.
                SelectedInventoryAuditInvoice.InventoryAuditDetailID = SelectedInventoryAuditInvoice.InventoryAuditDetail.ID

                ProcessPropertyChanged(False, "SelectedInventoryAuditDetail", "GridHeader", "InventoryAuditInvoices", "SelectedInventoryAuditInvoice")

            End If
        End Set
    End Property

    Private m_InventoryAuditInvoices As List(Of InventoryAuditInvoiceVM)
    Public ReadOnly Property InventoryAuditInvoices As List(Of InventoryAuditInvoiceVM)
        Get
            ' The list is built lazily and stays cached until a caller sets the field to Nothing
            ' and raises InventoryAuditInvoices.
            If (m_InventoryAuditInvoices Is Nothing) Then
                If SelectedInventoryAuditDetail Is Nothing Then
                    ' With no detail selected, the grid shows every detail's invoices flattened
                    ' into one list.
                    m_InventoryAuditInvoices = InventoryAuditDetails.SelectMany(Function(iad) iad.InventoryAuditInvoices).ToList
                Else
                    m_InventoryAuditInvoices = SelectedInventoryAuditDetail.InventoryAuditInvoices.ToList
                End If
            End If
            Return m_InventoryAuditInvoices
        End Get
    End Property


    Private m_SelectedInventoryAuditInvoice As InventoryAuditInvoiceVM
    Public Property SelectedInventoryAuditInvoice() As InventoryAuditInvoiceVM
        Get
            ' This getter never returns Nothing. After the property is set to Nothing, the next
            ' read creates a blank invoice under the selected detail or under the placeholder.
            If m_SelectedInventoryAuditInvoice Is Nothing Then
                m_SelectedInventoryAuditInvoice = New InventoryAuditInvoiceVM(Nothing, If(SelectedInventoryAuditDetail, EmptyInventoryAuditDetail))
                ' Removing the handler before adding it keeps exactly one subscription to
                ' OnValidateInvoice.
                RemoveHandler m_SelectedInventoryAuditInvoice.PropertyChangedValidate, AddressOf OnValidateInvoice
                AddHandler m_SelectedInventoryAuditInvoice.PropertyChangedValidate, AddressOf OnValidateInvoice
            End If
            Return m_SelectedInventoryAuditInvoice
        End Get
        Set(ByVal value As InventoryAuditInvoiceVM)
            ' The handler is moved from the old invoice to the new one, so only the current
            ' working invoice triggers validation.
            If (m_SelectedInventoryAuditInvoice IsNot value) Then
                If Not m_SelectedInventoryAuditInvoice Is Nothing Then
                    RemoveHandler m_SelectedInventoryAuditInvoice.PropertyChangedValidate, AddressOf OnValidateInvoice
                End If
                m_SelectedInventoryAuditInvoice = value
                If m_SelectedInventoryAuditInvoice IsNot Nothing Then
                    RemoveHandler m_SelectedInventoryAuditInvoice.PropertyChangedValidate, AddressOf OnValidateInvoice
                    AddHandler m_SelectedInventoryAuditInvoice.PropertyChangedValidate, AddressOf OnValidateInvoice
                End If

                ProcessPropertyChanged(False, "SelectedInventoryAuditInvoice")

            End If
        End Set
    End Property


    Private m_GridHeader As String
    Public Property GridHeader() As String
        Get
            Return m_GridHeader
        End Get
        Set(ByVal value As String)
            ' Notification is raised on every set, even when the value has not changed.
            m_GridHeader = value
            RaisePropertyChanged("GridHeader")
        End Set
    End Property
    Private m_InvoiceHeader As String
    Public Property InvoiceHeader() As String
        Get
            Return m_InvoiceHeader
        End Get
        Set(ByVal value As String)
            m_InvoiceHeader = value
            RaisePropertyChanged("InvoiceHeader")
        End Set
    End Property
    ''' <summary>
    ''' Holds the listed invoice that is being edited. Nothing means the form is in add mode, which
    ''' is why IsAddNewInvoice is raised with it.
    ''' </summary>
    Private m_InvoiceToEdit As InventoryAuditInvoiceVM
    Public Property InvoiceToEdit() As InventoryAuditInvoiceVM
        Get
            Return m_InvoiceToEdit
        End Get
        Set(ByVal value As InventoryAuditInvoiceVM)
            m_InvoiceToEdit = value
            ProcessPropertyChanged(False, "InvoiceToEdit", "IsAddNewInvoice")
        End Set
    End Property
    Public ReadOnly Property IsAddNewInvoice As Boolean
        Get
            Return InvoiceToEdit Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Each read of a command property builds a new RelayCommand.
    ''' </summary>
    Public ReadOnly Property ScanDocumentCommand As ICommand
        Get
            Return New RelayCommand(AddressOf ScanDocument)
        End Get
    End Property
    Public ReadOnly Property ScannedDocumentListCommand As ICommand
        Get
            Return New RelayCommand(AddressOf ViewScanDocuments)
        End Get
    End Property
    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            ' Saves the page, and leaves it only when the page is valid and the save cleared the
            ' dirty flag, so a failed save keeps the user on the page.
            Return New RelayCommand(Sub()
                                        OnSavePage()
                                        If Me.IsValid AndAlso Me.PageIsDirty = False Then OnBackPage()
                                    End Sub, Function() SecurityManager.HasUpdateAccess(20032, True))
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' Hands the save, back and reload routines to the base Navigate routine.
            Return New RelayCommand(Sub() Navigate(AddressOf OnSavePage, AddressOf OnBackPage, AddressOf OnLoadPage))
        End Get
    End Property

    Public ReadOnly Property CancelEditCommand As ICommand
        Get
            Return New RelayCommand(Sub() OnClearPage())
        End Get
    End Property
    Public ReadOnly Property SaveEditedInvoiceCommand As ICommand
        Get
            Return New RelayCommand(Sub() OnUpdateInvoice(), Function() SecurityManager.HasUpdateAccess(20033, True))
        End Get
    End Property
    Public ReadOnly Property AddInvoiceCommand As ICommand
        Get
            Return New RelayCommand(Sub() OnAddInvoice(), Function() SecurityManager.HasUpdateAccess(20033, True))
        End Get
    End Property

    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(Sub() OnClearPage(), Function() SecurityManager.HasAccess(20033, True))
        End Get
    End Property
    Public ReadOnly Property RemoveInventoryInvoiceCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveInvoice, Function() SecurityManager.HasUpdateAccess(20033, True))
        End Get
    End Property
    Public ReadOnly Property EditInventoryInvoiceCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditInvoice, Function() SecurityManager.HasUpdateAccess(20033, True))
        End Get
    End Property


    Public ReadOnly Property AddFormulaSupplierComand As ICommand
        Get
            ' The Add and Edit supplier commands for both types share two handlers. The handler
            ' picks the popup from the checked radio, not from the command that was used.
            Return New RelayCommand(AddressOf OnAddSupplierManageCommand,
                                    Function(e) Not Me.PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property EditFormulaSupplierComand As ICommand
        Get
            ' Edit is allowed only when the page is editable and the working invoice already has a
            ' supplier of this type.
            Return New RelayCommand(AddressOf OnSupplierManageCommand,
                                    Function(e) Not Me.PageIsReadOnly AndAlso Not Me.SelectedInventoryAuditInvoice.FormulaSupplier Is Nothing)
        End Get
    End Property
    Public ReadOnly Property AddGrocerySupplierComand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddSupplierManageCommand,
                                    Function(e) Not Me.PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property EditGrocerySupplierComand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSupplierManageCommand,
                                    Function(e) Not Me.PageIsReadOnly AndAlso Not Me.SelectedInventoryAuditInvoice.GrocerySupplier Is Nothing)
        End Get
    End Property

    Private Sub OnClearPage()
        ' Clearing the form must not change the page's dirty state, so the flag is saved here and
        ' restored in Finally.
        Dim IsDirty As Boolean = PageIsDirty
        Try
            ' AddingItem makes both validation handlers skip their checks while the fields are
            ' reset.
            AddingItem = True
            'Detail
            SelectedInventoryAuditDetail = Nothing

            ' The working invoice is dropped, so its getter builds a fresh blank one.
            SelectedInventoryAuditInvoice = Nothing
            FormulaButtonIsChecked = True

            InvoiceHeader = "Add Invoice"

            ClearAllValidationErrors()

            ' When no detail was selected, the setter above did nothing, so the cache is reset and
            ' raised here anyway.
            m_InventoryAuditInvoices = Nothing
            RaisePropertyChanged("SelectedInventoryAuditDetail", "GridHeader", "InventoryAuditInvoices", "SelectedInventoryAuditInvoice")
            AddingItem = False
            ' This is set after AddingItem is cleared, so raising IsAddNewInvoice switches the
            ' form back to add mode.
            InvoiceToEdit = Nothing

        Finally
            ' The flag is set to False first, then the value saved on entry is written back.
            PageIsDirty = False
            PageIsDirty = IsDirty
        End Try

    End Sub
    Private Sub OnLoadPage()
        ' Dirty is cleared before reloading, so data replaced by Load is not reported as unsaved.
        PageIsDirty = False
        Load()
        OnClearPage()
    End Sub
    Private Sub OnSavePage()
        Save()

        ' The scanning dialogs keep a dirty flag of their own, so it is cleared here as well once
        ' Save has run.
        ScanningDialogsVM.PageIsDirty = False

        PageIsDirty = False
    End Sub
    Private Sub OnBackPage()
        PageIsDirty = False
        ' Returns to the InventoryAudit view with a new InventoryAudit model built from this page.
        ' Dirty is cleared first.
        EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "InventoryAudit", .ViewModel = New InventoryAudit(Me)})
    End Sub

    Private Sub OnEditInvoice(selectedInvoice As Object)
        OnClearPage()
        'this will kick off onClearPag3 - which will not clear the InvoiceToEdit if set prior
        InvoiceToEdit = DirectCast(selectedInvoice, InventoryAuditInvoiceVM)
        If Not InvoiceToEdit Is Nothing Then
            ' Selecting the detail reparents the blank invoice created after clearing and filters
            ' the grid.
            SelectedInventoryAuditDetail = InvoiceToEdit.InventoryAuditDetail
            ' The form edits a new view model built from ShallowCopy of the listed invoice's
            ' model, while InvoiceToEdit still holds the listed invoice.
            Dim OtherInvoiceToEdit As New InventoryAuditInvoiceVM(InvoiceToEdit.Base.ShallowCopy(Of Model.InventoryAuditInvoice)(), SelectedInventoryAuditDetail)
            ' This runs before the working invoice is assigned, so the supplier clearing done by
            ' the radio setter hits the blank invoice and not the copy. With a GrocerySupplierID
            ' of 0 or none, the False value is ignored and formula stays checked from OnClearPage.
            GroceryButtonIsChecked = OtherInvoiceToEdit.GrocerySupplierID.GetValueOrDefault > 0
            SelectedInventoryAuditInvoice = OtherInvoiceToEdit
        End If
    End Sub
    Private Sub OnAddInvoice()
        If ValidateInvoice() Then
            AddInvoice(SelectedInventoryAuditInvoice)
            UpdateInvoices()
        End If
    End Sub
    Private Sub OnUpdateInvoice()
        If ValidateInvoice() Then
            ' This expects InvoiceToEdit to be set, as it is after OnEditInvoice. The original
            ' model is passed along with the edited copy.
            UpdateInvoice(SelectedInventoryAuditInvoice, InvoiceToEdit.Base)
            UpdateInvoices()
        End If
    End Sub
    Private Sub OnRemoveInvoice(selectedInvoice As Object)
        Dim SelectedInvoiceVM As InventoryAuditInvoiceVM = selectedInvoice
        If SelectedInvoiceVM Is Nothing Then Exit Sub
        ' The invoice is removed only if the user answers Yes.
        If MessageBoxHelper.Ask(StringTable.InventoryAudit.InformationalMessages.RemoveInventoryAuditInvoice,
                                "Remove Inventory Audit Invoice?",
                                MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
            RemoveInvoice(SelectedInvoiceVM.Base)
            UpdateInvoices()
        End If
    End Sub

    Private Sub UpdateInvoices()
        OnClearPage()
        UpdateSummaryFields()
        m_InventoryAuditInvoices = Nothing
        RaisePropertyChanged("InventoryAuditInvoices")
        ' OnClearPage restores the earlier dirty state, so the change is marked dirty only after
        ' clearing.
        PageIsDirty = True
    End Sub

    Private Sub OnValidateInvoice(sender As Object, e As PropertyChangedEventArgs)
        Dim SelectedInvoiceVM As InventoryAuditInvoiceVM = sender
        If SelectedInvoiceVM Is Nothing Then Exit Sub

        ' The old error for the property is always cleared, even while AddingItem is set, so a
        ' suppressed change does not leave a stale error.
        ClearInvoiceValidationError(SelectedInvoiceVM, e)

        If AddingItem Then Exit Sub

        Select Case e.PropertyName
            Case NameOf(InventoryAuditInvoiceVM.DateReceived)
                If SelectedInvoiceVM.DateReceived Is Nothing Then
                    AddInvoiceValidationError(SelectedInvoiceVM, e, StringTable.InventoryAudit.ValidationErrorMessages.DateReceived)
                ElseIf Me.Date2.HasValue AndAlso (SelectedInvoiceVM.DateReceived > Me.Date2.Value.Date) Then
                    AddInvoiceValidationError(SelectedInvoiceVM, e, String.Format(StringTable.InventoryAudit.ValidationErrorMessages.DateReceivedTwo, Me.Date2.Value))
                ElseIf Me.Date1.HasValue Then
                    If SelectedInvoiceVM.DateReceived < Me.Date1.Value.Date Then
                        AddInvoiceValidationError(SelectedInvoiceVM, e, String.Format(StringTable.InventoryAudit.ValidationErrorMessages.DateReceivedOne, Me.Date1.Value))
                    End If
                End If

            Case NameOf(InventoryAuditInvoiceVM.FormulaSupplier)
                ' A supplier is required only for the type whose radio is checked. The other
                ' supplier may be empty.
                If FormulaButtonIsChecked AndAlso SelectedInvoiceVM.FormulaSupplier Is Nothing Then
                    AddInvoiceValidationError(SelectedInvoiceVM, e, StringTable.InventoryAudit.ValidationErrorMessages.FormulaSupplier)
                End If

            Case NameOf(InventoryAuditInvoiceVM.GrocerySupplier)
                If GroceryButtonIsChecked AndAlso SelectedInvoiceVM.GrocerySupplier Is Nothing Then
                    AddInvoiceValidationError(SelectedInvoiceVM, e, StringTable.InventoryAudit.ValidationErrorMessages.GrocerySupplier)
                End If
            Case NameOf(InventoryAuditInvoiceVM.QuantityReceived)
                ' A quantity of 0 or less is rejected.
                If SelectedInvoiceVM.QuantityReceived <= 0 Then
                    AddInvoiceValidationError(SelectedInvoiceVM, e, StringTable.InventoryAudit.ValidationErrorMessages.QuantityReceived)
                End If
        End Select
    End Sub
    Private Sub AddInvoiceValidationError(invoice As InventoryAuditInvoiceVM, e As System.ComponentModel.PropertyChangedEventArgs, Message As String)
        If invoice IsNot Nothing Then
            invoice.AddValidationError(e.PropertyName, Message, MessageType.Erratum)
            ' The error is also recorded on the page under a key prefixed with
            ' SelectedInventoryAuditInvoice, so the page's error list and bindings on that path
            ' show it.
            AddValidationError("SelectedInventoryAuditInvoice." & e.PropertyName, Message, MessageType.Erratum)
            RaisePropertyChanged("SelectedInventoryAuditInvoice." & e.PropertyName)
        End If
    End Sub
    Private Sub ClearInvoiceValidationError(invoice As InventoryAuditInvoiceVM, e As System.ComponentModel.PropertyChangedEventArgs)
        If invoice IsNot Nothing Then
            invoice.ClearValidationErrors(e.PropertyName)
        End If
        ' The page-level key is cleared even when the invoice is Nothing.
        ClearValidationErrors("SelectedInventoryAuditInvoice." & e.PropertyName)
        RaisePropertyChanged("SelectedInventoryAuditInvoice." & e.PropertyName)
    End Sub
    Protected Overrides Sub OnPropertyChangedValidate(e As PropertyChangedEventArgs)
        ' While AddingItem is set, a missing audit detail is not reported. The base handler still
        ' runs in every case.
        If Not AddingItem Then
            Select Case e.PropertyName
                Case "SelectedInventoryAuditDetail"
                    If m_SelectedInventoryAuditDetail Is Nothing Then
                        AddValidationError(e.PropertyName, StringTable.InventoryAudit.ValidationErrorMessages.SelectedInventoryAuditDetail, MessageType.Erratum)
                    End If

            End Select
        End If

        MyBase.OnPropertyChangedValidate(e)
    End Sub
    Public Function ValidateInvoice() As Boolean
        ' Errors are cleared on both the page and the working invoice, so only the results of this
        ' run remain.
        ClearAllValidationErrors()
        If Not m_SelectedInventoryAuditInvoice Is Nothing Then
            m_SelectedInventoryAuditInvoice.ClearAllValidationErrors()
        End If

        ' The detail and the invoice are checked separately, so errors for both appear together.
        ' The four invoice names match the cases in OnValidateInvoice.
        Dim DetailResult As Boolean = ValidateProperties("SelectedInventoryAuditDetail")
        Dim InvoiceResult As Boolean = True

        If Not m_SelectedInventoryAuditInvoice Is Nothing Then
            InvoiceResult = m_SelectedInventoryAuditInvoice.ValidateProperties("FormulaSupplier",
                                                                               "GrocerySupplier",
                                                                               "DateReceived",
                                                                               "QuantityReceived")
        End If

        ' The error summary is shown on failure, but it is not hidden here on success.
        If Not DetailResult OrElse Not InvoiceResult Then
            IsValidationErrorSummaryVisible = True
        End If

        Return DetailResult AndAlso InvoiceResult
    End Function

    Private Sub OnAddSupplierManageCommand(e As Object)
        ' The check follows the radio state, with formula checked first. If neither radio is
        ' checked, no popup opens.
        If FormulaButtonIsChecked Then
            ShowFormulaSupplierPopup(Nothing)
        ElseIf GroceryButtonIsChecked Then
            ShowGrocerySupplierPopup(Nothing)
        End If
    End Sub
    Private Sub OnSupplierManageCommand(e As Object)
        If FormulaButtonIsChecked Then
            ShowFormulaSupplierPopup(SelectedInventoryAuditInvoice.FormulaSupplier)
        ElseIf GroceryButtonIsChecked Then
            ShowGrocerySupplierPopup(SelectedInventoryAuditInvoice.GrocerySupplier)
        End If
    End Sub


    Private m_GrocerSupplierPopup As GrocerySupplier
    Public Property GrocerySupplierPopup As GrocerySupplier
        Get
            Return m_GrocerSupplierPopup
        End Get
        Set(value As GrocerySupplier)
            If m_GrocerSupplierPopup Is value Then Exit Property
            m_GrocerSupplierPopup = value
            RaisePropertyChanged("GrocerySupplierPopup")
        End Set
    End Property

    Private m_FormulaSupplierPopup As FormulaSupplier
    Public Property FormulaSupplierPopup As FormulaSupplier
        Get
            Return m_FormulaSupplierPopup
        End Get
        Set(value As FormulaSupplier)
            If m_FormulaSupplierPopup Is value Then Exit Property
            m_FormulaSupplierPopup = value
            RaisePropertyChanged("FormulaSupplierPopup")
        End Set
    End Property
    Private Sub ShowFormulaSupplierPopup(formulaSupplier As Model.FormulaSupplier)
        If formulaSupplier Is Nothing Then
            ' A new popup is built for each use. ID 0 with no supplier opens it for adding, and
            ' the supplier's own ID opens it for editing.
            FormulaSupplierPopup = New FormulaSupplier(0, formulaSupplier)
        Else
            FormulaSupplierPopup = New FormulaSupplier(formulaSupplier.ID, formulaSupplier)
        End If
        ' Removing the handler before adding it keeps a single handler on the popup's list-changed
        ' event.
        RemoveHandler FormulaSupplierPopup.FormulaSupplierListChanged, AddressOf OnFormulaSupplierListChanged
        AddHandler FormulaSupplierPopup.FormulaSupplierListChanged, AddressOf OnFormulaSupplierListChanged

        FormulaSupplierPopup.ShowPopup = True
    End Sub
    Protected Sub OnFormulaSupplierListChanged(newFormulaSupplier As Model.FormulaSupplier)
        ' Changing the supplier list should not mark the page dirty, so the flag saved here is
        ' restored in Finally.
        Dim SavedPageIsDirty As Boolean = PageIsDirty

        Try
            AddingItem = True
            UpdateFormulaSupplier(newFormulaSupplier)
            ' The supplier is taken from the refreshed FormulaSuppliers list by ID, so the invoice
            ' holds the list's own entry. If no entry matches, the invoice gets Nothing.
            SelectedInventoryAuditInvoice.FormulaSupplier = FormulaSuppliers.FirstOrDefault(Function(gs) gs.ID = newFormulaSupplier.ID)
            ProcessPropertyChanged(False, "SelectedInventoryAuditInvoice")
            m_InventoryAuditInvoices = Nothing
            RaisePropertyChanged("InventoryAuditInvoices")
            AddingItem = False
        Finally
            ' Restores the dirty state saved on entry, whether or not the update succeeded.
            PageIsDirty = SavedPageIsDirty
        End Try
    End Sub

    Private Sub ShowGrocerySupplierPopup(grocerySupplier As Model.GrocerySupplier)
        If grocerySupplier Is Nothing Then
            GrocerySupplierPopup = New GrocerySupplier(0, grocerySupplier)
        Else
            GrocerySupplierPopup = New GrocerySupplier(grocerySupplier.ID, grocerySupplier)
        End If
        RemoveHandler GrocerySupplierPopup.OnGrocerySupplierListChanged, AddressOf OnGrocerySupplierListChanged
        AddHandler GrocerySupplierPopup.OnGrocerySupplierListChanged, AddressOf OnGrocerySupplierListChanged

        GrocerySupplierPopup.ShowPopup = True
    End Sub

    Protected Sub OnGrocerySupplierListChanged(newGrocerySupplier As Model.GrocerySupplier)
        Dim SavedPageIsDirty As Boolean = PageIsDirty

        Try
            AddingItem = True
            UpdateGrocerySupplier(newGrocerySupplier)
            ' This follows the same steps as the formula handler: the grocery supplier is looked
            ' up by ID in the refreshed list, and Nothing is set when there is no match.
            SelectedInventoryAuditInvoice.GrocerySupplier = GrocerySuppliers.FirstOrDefault(Function(gs) gs.ID = newGrocerySupplier.ID)
            ProcessPropertyChanged(False, "SelectedInventoryAuditInvoice")
            m_InventoryAuditInvoices = Nothing
            RaisePropertyChanged("InventoryAuditInvoices")
            AddingItem = False
        Finally
            PageIsDirty = SavedPageIsDirty
        End Try
    End Sub

End Class
