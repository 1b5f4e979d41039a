' A view model for a page that searches inventory products by ID, name and selected product types,
' and opens a popup to add, view or edit one. A search runs in the background through
' StartAsynchronousTasks. The full result is kept in m_AllInventoryProducts, and the
' IsShowAllChecked setter rebuilds the visible InventoryProducts from it. When the popup raises
' SaveButtonPressed, the same query runs again through SaveInventoryProduct. Product types are
' loaded on first access, and their Selected flags decide which type IDs are sent to the search.
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Framework.Presentation
Imports Tormevo.Clinic.ViewModel.Events

Public Class CreateAndMaintainInventoryProduct
    Inherits ViewModelBase

#Region "Private Properties"

    ''' <summary>
    ''' The list the view shows. It is either the same instance as m_AllInventoryProducts or a
    ''' filtered copy of it.
    ''' </summary>
    Private m_InventoryProducts As ThreadSafeObservableCollection(Of Product)
    ''' <summary>
    ''' The unfiltered result of the last search or save. Every later show-all filtering starts from
    ''' this list.
    ''' </summary>
    Private m_AllInventoryProducts As ThreadSafeObservableCollection(Of Product)
    Private m_SelectedProduct As Product
    ''' <summary>
    ''' Set directly by the command handlers, so each one raises the property change itself.
    ''' </summary>
    Private m_AddEditViewInventoryProduct As AddEditViewInventoryProductPopup
    Private m_PopupTitle As String
    Private m_IsShowAllChecked As Boolean
    Private m_SelectedALL As Boolean
    Private m_Active As Boolean
    Private m_ProductName As String
    Private m_ProductID As Integer?
    Private m_AllProductTypes As List(Of ProductTypeVM)

#End Region

#Region "Public Properties"

    Public Property InventoryProducts As ThreadSafeObservableCollection(Of Product)
        Get
            Return m_InventoryProducts
        End Get
        Set(value As ThreadSafeObservableCollection(Of Product))
            m_InventoryProducts = value
            RaisePropertyChanged("InventoryProducts")
        End Set
    End Property

    Public Property SelectedProduct As Product
        Get
            Return m_SelectedProduct
        End Get
        Set(value As Product)
            m_SelectedProduct = value
            RaisePropertyChanged("SelectedProduct")
        End Set
    End Property

    Public Property AddEditViewInventoryProduct As AddEditViewInventoryProductPopup
        Get
            Return m_AddEditViewInventoryProduct
        End Get
        Set(value As AddEditViewInventoryProductPopup)
            m_AddEditViewInventoryProduct = value
        End Set
    End Property

    Public Property PopupTitle As String
        Get
            Return m_PopupTitle
        End Get
        Set(value As String)
            m_PopupTitle = value
            RaisePropertyChanged("PopupTitle")
        End Set
    End Property

    Public Property SelectedALL As Boolean
        Get
            Return m_SelectedALL
        End Get
        Set(value As Boolean)
            m_SelectedALL = value
            ' Sets Selected on every product type. Reading ALLProductTypes here can load the types
            ' the first time it is used.
            If value Then
                For Each ProductTypeVM As ProductTypeVM In ALLProductTypes
                    ProductTypeVM.Selected = True
                Next
            Else
                For Each ProductTypeVM As ProductTypeVM In ALLProductTypes
                    ProductTypeVM.Selected = False
                Next
            End If

            RaisePropertyChanged("SelectedALL")
        End Set
    End Property

    Public Property IsShowAllChecked As Boolean
        Get
            Return m_IsShowAllChecked
        End Get
        Set(value As Boolean)
            m_IsShowAllChecked = value
            ' When checked, the visible list is the full result itself. When unchecked, it is a
            ' new collection holding only products whose Active is True. If no search has run yet,
            ' the list stays as it is and only the flag changes.
            If m_IsShowAllChecked = True And Not m_AllInventoryProducts Is Nothing Then
                InventoryProducts = m_AllInventoryProducts
            ElseIf Not m_AllInventoryProducts Is Nothing Then

                InventoryProducts = New ThreadSafeObservableCollection(Of Product)(
                m_AllInventoryProducts.Where(Function(Product) Product.Active = True).ToList())

            End If
            RaisePropertyChanged("IsShowAllChecked")
        End Set
    End Property

    Public Property ProductID As Integer?
        Get
            Return m_ProductID
        End Get
        Set(value As Integer?)
            m_ProductID = value
            RaisePropertyChanged("ProductID")
        End Set
    End Property

    Public Property ProductName As String
        Get
            Return m_ProductName
        End Get
        Set(value As String)
            m_ProductName = value
            RaisePropertyChanged("ProductName")
        End Set
    End Property

    Public Property ALLProductTypes As List(Of ProductTypeVM)
        Get
            ' Loaded once from ProductType.GetProductTypesByStatus(False), with each item wrapped
            ' in a ProductTypeVM. It is then cached until the setter replaces it.
            If m_AllProductTypes Is Nothing Then
                m_AllProductTypes = ProductType.GetProductTypesByStatus(False).ConvertAll(Function(Item) New ProductTypeVM(Item)).ToList
            End If
            Return m_AllProductTypes
        End Get
        Set(value As List(Of ProductTypeVM))
            m_AllProductTypes = value
        End Set
    End Property

    Public ReadOnly Property SearchCommand As ICommand
        Get
            ' Each read builds a new RelayCommand. The command holds no state of its own.
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property

    Public ReadOnly Property AddNewProductCommand As ICommand
        Get
            ' Adding is disabled while the page is read-only.
            Return New RelayCommand(AddressOf OnAddNewProductCommand, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property ViewProductCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnViewProductCommand)
        End Get
    End Property

    Public ReadOnly Property EditProductCommand As ICommand
        Get
            ' Editing is enabled only when the user has update access to
            ' SecurityKeyName.Clinic_Product.
            Return New RelayCommand(AddressOf OnEditProductCommand, Function() SecurityManager.HasUpdateAccess(SecurityKeyName.Clinic_Product, True))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        Me.HelpLink = Help.Create_and_Maintain_Inventory_Product
    End Sub

#End Region

#Region "Methods"

    Private Sub OnCancel(Param As Object)

        ' The dirty flag is reset before the navigate-back event is published.
        Me.PageIsDirty = False

        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub

    Private Sub OnAddNewProductCommand(param As Object)
        Dim Product As New Product()
        ' The add popup starts with an empty Product. The field is assigned directly, so
        ' RaisePropertyChanged below tells the view about the new popup.
        m_AddEditViewInventoryProduct = New AddEditViewInventoryProductPopup(Product, ActionMode.Add, Me)
        m_AddEditViewInventoryProduct.PageIsDirty = False
        m_AddEditViewInventoryProduct.ShowPopup = True
        m_AddEditViewInventoryProduct.PopupTitle = "Add Product"

        RaisePropertyChanged("AddEditViewInventoryProduct")

        ' Subscribes to the new popup instance, so a save from it reruns the search through
        ' SaveInventoryProduct.
        AddHandler AddEditViewInventoryProduct.SaveButtonPressed, AddressOf SaveInventoryProduct
    End Sub

    ''' <summary>
    ''' View mode attaches no save handler, so nothing refreshes after the popup closes. Nothing
    ''' happens if no row is selected.
    ''' </summary>
    Private Sub OnViewProductCommand(param As Object)
        If SelectedProduct IsNot Nothing Then
            m_AddEditViewInventoryProduct = New AddEditViewInventoryProductPopup(SelectedProduct, ActionMode.View, Me)
            m_AddEditViewInventoryProduct.PageIsDirty = False
            m_AddEditViewInventoryProduct.ShowPopup = True
            RaisePropertyChanged("AddEditViewInventoryProduct")
        End If
    End Sub

    Private Sub OnEditProductCommand(param As Object)
        If Not SelectedProduct Is Nothing Then
            ' Edit mode passes the selected Product instance itself to the popup, not a new one.
            m_AddEditViewInventoryProduct = New AddEditViewInventoryProductPopup(SelectedProduct, ActionMode.Edit, Me)
            m_AddEditViewInventoryProduct.PageIsDirty = False
            m_AddEditViewInventoryProduct.ShowPopup = True
            RaisePropertyChanged("AddEditViewInventoryProduct")

            AddHandler AddEditViewInventoryProduct.SaveButtonPressed, AddressOf SaveInventoryProduct
        End If
    End Sub

    Private Sub SaveInventoryProduct()
        Dim typeids As List(Of Integer) = New List(Of Integer)()
        ' Collects the IDs of the product types whose Selected is True. If none are selected, the
        ' list is empty.
        typeids = (From _ProductTypeVM As ProductTypeVM In ALLProductTypes.Where(Function(_ProductTypeVM) _ProductTypeVM.Selected) Select _ProductTypeVM.ID).ToList()

        ' Reruns the query at once with the current criteria, on whatever thread raises
        ' SaveButtonPressed.
        m_AllInventoryProducts = New ThreadSafeObservableCollection(Of Product)(Product.SearchProducts(ProductID, ProductName, typeids).ToList())

        ' Both branches leave every result visible. The setter call below then applies the Active
        ' filter when show-all is off.
        If IsShowAllChecked = True And Not m_AllInventoryProducts Is Nothing Then
            InventoryProducts = m_AllInventoryProducts
        Else
            InventoryProducts = New ThreadSafeObservableCollection(Of Product)(
                m_AllInventoryProducts.Select(Function(Product) Product).ToList())
        End If
        ' Assigning the flag to itself runs the IsShowAllChecked setter. For example, with 5
        ' results of which 2 are inactive and show-all unchecked, 3 are shown.
        IsShowAllChecked = m_IsShowAllChecked

    End Sub

    Private Sub OnSearch(ByVal Paramater As Object)
        IsPageLoading = True

        ' A Nullable with no value turns into an empty string, so this is true only when ProductID
        ' is empty. It then stays Nothing and a change notification is raised.
        If String.IsNullOrEmpty(ProductID.ToString) Then
            ProductID = Nothing
        End If
        ' IsPageLoading stays True until OnThreadedSearch finishes. The command parameter is
        ' passed through to it unchanged.
        Me.StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(New Action(Of Object)(AddressOf OnThreadedSearch), Paramater))

    End Sub

    Private Sub OnThreadedSearch(ByVal Paramater As Object)

        Dim typeids As List(Of Integer) = New List(Of Integer)()
        typeids = (From _ProductTypeVM As ProductTypeVM In ALLProductTypes.Where(Function(_ProductTypeVM) _ProductTypeVM.Selected) Select _ProductTypeVM.ID).ToList()

        ' An empty or whitespace-only name is written to the field, without a notification, so
        ' SearchProducts receives Nothing rather than blank text.
        If String.IsNullOrWhiteSpace(ProductName) Then
            m_ProductName = Nothing
        End If

        m_AllInventoryProducts = New ThreadSafeObservableCollection(Of Product)(Product.SearchProducts(ProductID, ProductName, typeids))

        ' Only posts a status message. The visible list is still replaced, and ends up empty.
        If m_AllInventoryProducts.Count = 0 Then
            PostStatusMessage("No result found.")
        End If

        ' The bound collection is replaced on the UI dispatcher, because this method runs as a
        ' background task.
        Shell.UIDispatcher.Invoke(New Action(
                Sub()
                    InventoryProducts = New ThreadSafeObservableCollection(Of Product)(
                    m_AllInventoryProducts.Select(Function(Product) Product).ToList())
                End Sub))
        ' Rerunning the setter applies the Active filter to the new results when show-all is
        ' unchecked.
        IsShowAllChecked = m_IsShowAllChecked
        IsPageLoading = False

    End Sub

    ''' <summary>
    ''' Resets the search criteria and deselects every product type. Unchecking show-all filters the
    ''' current results down to active products but does not empty them.
    ''' </summary>
    Private Sub OnClear(ByVal Paramater As Object)
        ProductName = String.Empty
        ProductID = Nothing
        Me.SelectedALL = False
        Me.IsShowAllChecked = False
    End Sub

#End Region

End Class
