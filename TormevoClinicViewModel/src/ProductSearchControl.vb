' View model for a product lookup popup: the user fills in ID, name, product type and the MCH-only
' flag, and the search command hands the query to a background task that fills the results grid.
' Double-clicking a result or using the add command raises SelectedProduct with that product and
' closes the popup. After each search, the result count sets the select-button and visibility
' flags, and the dock-panel flag is always the inverse of the results flag. The clear command
' resets the filter inputs but leaves the last results in place.
Imports Tormevo.Model
Imports System.Windows.Threading

Public Class ProductSearchControl
    Inherits ViewModelBase

#Region "Declarations"
    Private m_ShowPopup As Boolean
    Private m_AllProductTypes As List(Of ProductTypeVM)
    Private m_SelectedALLProductType As ProductTypeVM
    Private m_ProductSearchResults As List(Of Product)
    Private m_SelectedProduct As Product
    Private m_ProductName As String
    Private m_ProductID As Nullable(Of Integer)
    Private m_EditProductItem As EditProductItem
    Private m_OrderProduct As OrderProduct
    Private m_IsSelectButtonEnabled As Boolean
    ''' <summary>
    ''' Starts as True so the dock panel stays hidden until a search comes back empty.
    ''' </summary>
    Private m_IsSearchResultsVisible As Boolean = True
    Private m_IsMCHOnly As Boolean = False
    Private m_SelectedProductSearchResult As Product

#End Region

#Region "Use for Book Product Screen"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Both overloads only store the passed object in a field for the owning screen.
    ''' </summary>
    Public Sub New(EditProductItem As EditProductItem)
        m_EditProductItem = EditProductItem
    End Sub
    Public Sub New(OrderProduct As OrderProduct)
        m_OrderProduct = OrderProduct
    End Sub

#End Region

#Region "Book Product Popup"
    ''' <summary>
    ''' Each Get creates a new RelayCommand, so bindings that read the property twice get different
    ''' command instances; the same holds for the commands below.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#Region "Events"
    ''' <summary>
    ''' Shadows hides any base-class member with this name; handlers receive the product the user
    ''' picked.
    ''' </summary>
    Public Shadows Event SelectedProduct(Product As Product)
#End Region

#Region "CommandProperties"
    Public ReadOnly Property SearchCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property
    Public ReadOnly Property ClearCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property

    Public ReadOnly Property SearchResultsDoubleClickCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearchResultsDoubleClick)
        End Get
    End Property

    Public ReadOnly Property AddToOrderCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddToOrder)
        End Get
    End Property
#End Region     'Commands to perform operation any UI level event.

#Region "UIProperties"
    Public Property ProductID As Nullable(Of Integer)
        Get
            Return m_ProductID
        End Get
        Set(value As Nullable(Of Integer))
            m_ProductID = value
            RaisePropertyChanged("ProductID")
        End Set
    End Property
    Public Property ProductName As String
        Get
            Return m_ProductName
        End Get
        Set(value As String)
            ' Blank or whitespace-only input is stored as Nothing, so the search receives Nothing
            ' rather than spaces; for example, "   " becomes Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                m_ProductName = Nothing
            Else
                m_ProductName = value
            End If

            RaisePropertyChanged("ProductName")
        End Set
    End Property
    Public Property ALLProductTypes As List(Of ProductTypeVM)
        Get
            ' Loaded on first read from GetProductTypesByStatus(False), with each entry wrapped in
            ' a ProductTypeVM; the setter raises no change notification.
            If (Me.m_AllProductTypes Is Nothing) Then
                m_AllProductTypes = ProductType.GetProductTypesByStatus(False).ConvertAll(Function(Item) New ProductTypeVM(Item)).ToList

            End If
            Return Me.m_AllProductTypes
        End Get
        Set(value As List(Of ProductTypeVM))
            Me.m_AllProductTypes = value
        End Set
    End Property
    Public Property SelectedALLProductType As ProductTypeVM
        Get
            Return m_SelectedALLProductType
        End Get
        Set(value As ProductTypeVM)
            m_SelectedALLProductType = value
            RaisePropertyChanged("SelectedALLProductType")
        End Set
    End Property
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

#End Region

#Region "GridProperties"
    Public Property ProductSearchResults As List(Of Product)
        Get
            If m_ProductSearchResults Is Nothing Then
                m_ProductSearchResults = New List(Of Product)
            End If
            Return m_ProductSearchResults
        End Get
        Set(value As List(Of Product))
            m_ProductSearchResults = value
            RaisePropertyChanged("ProductSearchResults")
        End Set
    End Property
    Public Property SelectedProductSearchResult As Product

        Get
            Return m_SelectedProduct
        End Get
        Set(value As Product)
            m_SelectedProduct = value
            ' IsAddButtonEnabled is computed from this selection, so its notification is raised
            ' together with the selection change.
            RaisePropertyChanged("SelectedProductSearchResult", "IsAddButtonEnabled")
        End Set
    End Property

    Public ReadOnly Property IsAddButtonEnabled As Boolean
        Get
            If m_SelectedProduct IsNot Nothing Then
                Return True
            Else
                Return False
            End If

        End Get

    End Property
    Public Property IsSelectButtonEnabled As Boolean
        Get
            Return m_IsSelectButtonEnabled
        End Get
        Set(value As Boolean)
            m_IsSelectButtonEnabled = value
            RaisePropertyChanged("IsSelectButtonEnabled")
        End Set
    End Property
    Public ReadOnly Property NoResultMessage As String
        Get
            Return "No Results Found"
        End Get
    End Property
    Public Property IsSearchResultsVisible As Boolean
        Get
            Return m_IsSearchResultsVisible
        End Get
        Set(value As Boolean)
            m_IsSearchResultsVisible = value
            RaisePropertyChanged("IsSearchResultsVisible", "IsDockPanelVisible")
        End Set
    End Property
    Public ReadOnly Property IsDockPanelVisible As Boolean
        Get
            ' Returns the inverse of the results flag: True only when the last search found
            ' nothing.
            Return If(m_IsSearchResultsVisible, False, True)
        End Get
    End Property
    Public Property IsMCHOnly As Boolean
        Get
            Return m_IsMCHOnly
        End Get
        Set(value As Boolean)
            m_IsMCHOnly = value
            RaisePropertyChanged("IsMCHOnly")
        End Set
    End Property


#End Region

#Region "CommandMethods"
    Private Sub OnSearchResultsDoubleClick(ByVal e As Object)
        ' A Nothing argument is ignored; any non-Product argument makes CType throw
        ' InvalidCastException.
        If e IsNot Nothing Then
            Dim product As Product = CType(e, Product)
            RaiseEvent SelectedProduct(product)
            ' Setting the field and then raising "ShowPopup" has the same effect as assigning
            ' through the ShowPopup setter.
            m_ShowPopup = False
            RaisePropertyChanged("ShowPopup")
        End If

    End Sub
    Private Sub OnAddToOrder(e As Object)

        ' Adding to the order follows exactly the same path as a double-click on a result.
        OnSearchResultsDoubleClick(e)

    End Sub

    Private Sub OnCancel(value As Object)
        ShowPopup = False
    End Sub

    Private Sub OnSearch(Paramater As Object)
        IsPageLoading = True
        ' ToString on a Nullable with no value returns an empty string, so this branch runs only
        ' when ProductID is unset; assigning Nothing again just raises its change notification.
        If (String.IsNullOrEmpty(ProductID.ToString())) Then
            ProductID = Nothing
        End If
        ' The query runs through StartAsynchronousTasks; IsPageLoading is set before the call and
        ' cleared inside OnThreadedSearch.
        StartAsynchronousTasks({New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, Paramater)})

    End Sub


    Private Sub OnThreadedSearch(Paramater As Object)
        ' When no type is selected, the list stays empty. Otherwise it holds the selected ID once
        ' for each matching entry in ALLProductTypes: if type 7 is selected and listed once, the
        ' list is {7}.
        Dim ProductTypeIDs As New List(Of Integer)
        If m_SelectedALLProductType IsNot Nothing Then
            ProductTypeIDs = ALLProductTypes.Where(Function(_ProductTypeVM) _ProductTypeVM.ID = m_SelectedALLProductType.ID).Select(Function(_ProductTypeVM) _ProductTypeVM.ID).ToList()
        End If

        ' Only products with Active set are kept, whatever SearchProducts returns.
        Dim ProductList = Tormevo.Model.Product.SearchProducts(ProductID, ProductName, ProductTypeIDs).Where(Function(_P) _P.Active).ToList()
        If IsMCHOnly Then
            ' MCH-only mode also drops products whose MCHItemID is Nothing.
            ProductList = ProductList.Where(Function(_PM) _PM.MCHItemID IsNot Nothing).ToList()
        End If
        ' Each result is copied into a new Product before being assigned, which raises the grid's
        ' change notification.
        ProductSearchResults = ProductList.ConvertAll(Function(x) New Product(x))

        IsPageLoading = False

        ' An empty result sets both flags to False, so IsDockPanelVisible turns True and can show
        ' NoResultMessage in place of the grid.
        If ProductSearchResults.Count > 0 Then
            IsSelectButtonEnabled = True
            IsSearchResultsVisible = True
        Else
            IsSelectButtonEnabled = False
            IsSearchResultsVisible = False
        End If
    End Sub

    Private Sub OnClear(Paramater As Object)

        ' Only the filter inputs are reset; ProductSearchResults and the current selection are
        ' kept.
        ProductName = Nothing
        ProductID = Nothing
        SelectedALLProductType = Nothing
        IsMCHOnly = False
    End Sub

#End Region

#End Region

End Class
