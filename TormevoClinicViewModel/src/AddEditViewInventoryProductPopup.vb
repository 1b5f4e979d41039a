' Backs a popup for adding, viewing or editing one inventory product. The constructor copies the
' caller's product into SelectedProduct, so the bound properties change only that copy, and the
' caller's instance is overwritten only when a save goes through. The constructor also loads the
' product types and food categories and preselects the product's current type and food
' subcategory. Saving runs Validate. It may then ask a Yes/No question when an existing product's
' Active flag changed. After that it saves the product, posts status messages, raises
' SaveButtonPressed and stores the food subcategory link.
Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.Enumerations
Imports Tormevo.Model
Public Class AddEditViewInventoryProductPopup
    Inherits ViewModelBase
    ''' <summary>
    ''' Used only to show the activation and deactivation prompts in OnSave.
    ''' </summary>
    Private m_CreateAndMaintainInventoryProduct As CreateAndMaintainInventoryProduct
    ''' <summary>
    ''' The instance the caller passed in. Right before a save it receives the edited values through
    ''' CopyTo and then replaces SelectedProduct.
    ''' </summary>
    Private m_OriginalProduct As Product
    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()
#Region "Data Members"
    Private m_Product As New Product
    Private m_SelectedProductType As ProductType
    Private m_ModelInventoryProductTypes As List(Of ProductType)
    Private m_FoodCategories As List(Of FoodCategory)
    Private m_FoodSubCategories As List(Of FoodSubcategory)
    Private m_SelectedFoodSubCategory As FoodSubcategory
    Private m_SelectedFoodCategory As FoodCategory
    ''' <summary>
    ''' The Active flag as it was when the popup opened. It is compared with the current flag to
    ''' decide whether saving an existing product needs an activation or deactivation prompt.
    ''' </summary>
    Private m_InitialActive As Boolean
    Private m_ShowPopup As Boolean
    Private m_IsEditMode As Boolean
    Private m_EnableReorderPoint As Boolean = False
    Private m_PopupTitle As String
    Private m_IsActiveVisible As Boolean = True
    Private m_ShowCancelPrompt As Boolean
#End Region
    ''' <summary>
    ''' ActMode View makes IsEditMode False, and OnSave then does nothing. Any other mode allows
    ''' saving.
    ''' </summary>
    Public Sub New(Product As Product, ActMode As ActionMode, CreateAndMaintainInventoryProduct As CreateAndMaintainInventoryProduct)
        m_CreateAndMaintainInventoryProduct = CreateAndMaintainInventoryProduct
        Me.SelectedProduct = New Product()
        Product.CopyTo(Me.SelectedProduct)
        m_OriginalProduct = Product
        Me.InitialActive = Me.SelectedProduct.Active
        If ActMode = ActionMode.View Then
            Me.IsEditMode = False
        Else
            Me.IsEditMode = True
        End If

        ' Loaded before the product type is matched below, since that match searches this list.
        ProductTypes = ProductType.GetProductTypesByStatus(False)
        FoodCategories = FoodCategory.GetAllFoodCategories()


        ' Looks up the existing food subcategory link by the caller's product ID. When there is
        ' none, both food selections stay Nothing.
        Dim foodType = FoodSubcategoryProduct.GetFoodSubcategoryToProductbyProductId(Product.ID)
        If (foodType IsNot Nothing) Then
            SelectedFoodCategory = foodType.FoodSubcategory.FoodCategory
            ' FoodSubCategories was filled by the SelectedFoodCategory setter just above, so that
            ' assignment must come first. The list holds only that category's active
            ' subcategories. SingleOrDefault gives Nothing when none of them has the linked ID.
            SelectedFoodSubCategory = (From s In FoodSubCategories
                                       Where s.ID = foodType.FoodSubcategoryID).SingleOrDefault
        End If


        If SelectedProduct.ProductType IsNot Nothing Then
            If SelectedProduct.ProductType.IsReorderThresholdRequired And Me.IsEditMode Then
                Me.EnableReorderPoint = True

            End If
            ' Matching by ID makes SelectedProductType one of the instances in ProductTypes, not
            ' the object on the product. The assignment goes through the setter, which sets
            ' EnableReorderPoint again from the matched type. If no ID matches,
            ' SelectedProductType stays Nothing and Validate reports the type as required.
            For Each ProductType In ProductTypes

                If ProductType.ID = SelectedProduct.ProductType.ID Then

                    SelectedProductType = ProductType
                    Exit For
                End If
            Next

        End If


        ' Any mode other than Edit or View is treated as Add. The Active box is hidden and the new
        ' product starts active.
        If ActMode = ActionMode.Edit Then
            PopupTitle = "Edit Product"
        ElseIf ActMode = ActionMode.View Then
            PopupTitle = "View Product"
        Else
            IsActiveVisible = False
            SelectedProduct.Active = True
            PopupTitle = "Add Product"
        End If
        Me.ListenforErrorChanges = True
    End Sub
    ''' <summary>
    ''' The working copy while the popup is open. It becomes the caller's instance once a save runs.
    ''' </summary>
    Public Property SelectedProduct() As Product
        Get
            Return m_Product
        End Get
        Set(ByVal value As Product)
            m_Product = value
        End Set
    End Property
    Public Overridable Property SelectedProductType() As ProductType
        Get
            Return m_SelectedProductType

        End Get
        Set(ByVal Value As ProductType)
            ' Clears the earlier type error. A Nothing value leaves EnableReorderPoint as it was.
            ' Otherwise the flag follows the type's IsReorderThresholdRequired.
            ClearValidationErrors("SelectedProductType")
            m_SelectedProductType = Value
            If Value IsNot Nothing Then
                If Value.IsReorderThresholdRequired Then
                    EnableReorderPoint = True
                Else
                    EnableReorderPoint = False
                End If
            End If
            RaisePropertyChanged("SelectedProductType", "EnableReorderPoint")
        End Set
    End Property
    Public Property ProductTypes As List(Of ProductType)
        Get
            Return m_ModelInventoryProductTypes
        End Get
        Set(ByVal Value As List(Of ProductType))
            m_ModelInventoryProductTypes = Value
            RaisePropertyChanged("SelectedProductType")
        End Set
    End Property
    Public Property FoodCategories As List(Of FoodCategory)
        Get
            Return m_FoodCategories
        End Get
        Set(value As List(Of FoodCategory))
            m_FoodCategories = value
            RaisePropertyChanged("FoodCategories")
        End Set
    End Property
    Public Property FoodSubCategories As List(Of FoodSubcategory)
        Get
            Return m_FoodSubCategories
        End Get
        Set(value As List(Of FoodSubcategory))
            m_FoodSubCategories = value
            RaisePropertyChanged("FoodSubCategories")
        End Set
    End Property

    Public Property SelectedFoodSubCategory As FoodSubcategory
        Get
            Return m_SelectedFoodSubCategory
        End Get
        Set(value As FoodSubcategory)
            m_SelectedFoodSubCategory = value
            RaisePropertyChanged("SelectedFoodSubCategory")
        End Set
    End Property

    Public Property SelectedFoodCategory As FoodCategory
        Get
            Return m_SelectedFoodCategory
        End Get
        Set(value As FoodCategory)
            m_SelectedFoodCategory = value
            ' A Nothing category leaves FoodSubCategories holding the previous category's list.
            ' Otherwise the list holds the category's active subcategories sorted by Description.
            If value IsNot Nothing Then
                Dim list As IList(Of FoodSubcategory) = m_SelectedFoodCategory.ActiveFoodSubcategories
                FoodSubCategories = list.OrderBy(Function(o) o.Description).ToList
            End If
            RaisePropertyChanged("SelectedFoodCategory", "FoodSubCategories")
        End Set
    End Property

    Public Property InitialActive() As Boolean
        Get
            Return m_InitialActive
        End Get
        Set(ByVal value As Boolean)
            m_InitialActive = value
            RaisePropertyChanged("InitialActive")
        End Set
    End Property
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property IsEditMode() As Boolean
        Get
            Return m_IsEditMode
        End Get
        Set(ByVal value As Boolean)
            m_IsEditMode = value
            RaisePropertyChanged("IsEditMode")
        End Set
    End Property
    Public Property EnableReorderPoint() As Boolean
        Get
            Return m_EnableReorderPoint
        End Get
        Set(value As Boolean)
            m_EnableReorderPoint = value
            RaisePropertyChanged("EnableReorderPoint")
        End Set
    End Property
    Public Property PopupTitle() As String
        Get
            Return m_PopupTitle
        End Get
        Set(ByVal value As String)
            m_PopupTitle = value
            RaisePropertyChanged("PopupTitle")
        End Set
    End Property
    Public Property IsActiveVisible() As Boolean
        Get
            Return m_IsActiveVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsActiveVisible = value
            RaisePropertyChanged("IsActiveVisible")
        End Set
    End Property
    ''' <summary>
    ''' Empty for an unsaved product (ID 0 or below), so no ID is shown until the product has been
    ''' saved.
    ''' </summary>
    Public ReadOnly Property ID As String
        Get
            If m_Product.ID > 0 Then
                Return m_Product.ID.ToString
            End If
            Return String.Empty
        End Get
    End Property
    Public Property Name As String
        Get
            Return m_Product.Name
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("Name")
            ' The trimmed name is what gets stored, so " Saline " is saved and checked for
            ' duplicates as "Saline".
            m_Product.Name = Trim(value)
            ' Each editable field marks the page dirty and turns on the cancel prompt.
            PageIsDirty = True
            ShowCancelPrompt = True
            RaisePropertyChanged("Name")
        End Set
    End Property
    Public Property Notes As String
        Get
            Return m_Product.Notes
        End Get
        Set(ByVal value As String)
            m_Product.Notes = value
            PageIsDirty = True
            ShowCancelPrompt = True
            RaisePropertyChanged("Notes")
        End Set
    End Property
    Public Property Active As Boolean
        Get
            Return m_Product.Active
        End Get
        Set(ByVal value As Boolean)
            m_Product.Active = value
            PageIsDirty = True
            ShowCancelPrompt = True
            RaisePropertyChanged("Active")
        End Set
    End Property
    Public Property MCHItemID As String
        Get
            Return m_Product.MCHItemID
        End Get
        Set(ByVal value As String)
            m_Product.MCHItemID = value
            PageIsDirty = True
            ShowCancelPrompt = True
            RaisePropertyChanged("MCHItemID")
        End Set
    End Property
    Public Property CAPWarehouseID As String
        Get
            Return m_Product.CAPWarehouseID
        End Get
        Set(ByVal value As String)
            m_Product.CAPWarehouseID = value
            PageIsDirty = True
            ShowCancelPrompt = True
            RaisePropertyChanged("CAPWarehouseID")
        End Set
    End Property
    Public Property ShowCancelPrompt As Boolean
        Get
            Return m_ShowCancelPrompt
        End Get
        Set(ByVal value As Boolean)
            m_ShowCancelPrompt = value
            RaisePropertyChanged("ShowCancelPrompt")
        End Set
    End Property


    ''' <summary>
    ''' Zero in the model and an empty value in the UI are treated as the same. Setting Nothing
    ''' stores 0, and a stored 0 reads back as Nothing, so an entered 0 is shown as blank.
    ''' </summary>
    Public Property ReorderPoint() As Integer?
        Get
            If m_Product.ReorderPoint = 0 Then
                Return Nothing
            Else
                Return m_Product.ReorderPoint
            End If

        End Get
        Set(ByVal value As Integer?)
            If value.HasValue Then
                m_Product.ReorderPoint = value.Value
            Else
                m_Product.ReorderPoint = 0
            End If
            PageIsDirty = True
            ShowCancelPrompt = True
            RaisePropertyChanged("ReorderPoint")
        End Set
    End Property


    ''' <summary>
    ''' Uses the same 0-as-empty mapping as ReorderPoint.
    ''' </summary>
    Public Property LeadTime() As Integer?
        Get
            If m_Product.LeadTime = 0 Then
                Return Nothing
            Else
                Return m_Product.LeadTime
            End If

        End Get
        Set(ByVal value As Integer?)
            If value.HasValue Then
                m_Product.LeadTime = value.Value
            Else
                m_Product.LeadTime = 0
            End If
            PageIsDirty = True
            ShowCancelPrompt = True
            RaisePropertyChanged("LeadTime")
        End Set
    End Property

    Public Property ProductModel() As String
        Get
            Return m_Product.ManufacturerModel
        End Get
        Set(ByVal value As String)
            m_Product.ManufacturerModel = value
            PageIsDirty = True
            ShowCancelPrompt = True
            RaisePropertyChanged("ProductModel")
        End Set
    End Property


#Region "Commands "

    ''' <summary>
    ''' Each read builds a new RelayCommand bound to OnSave.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    ''' <summary>
    ''' Only hides the popup and clears the dirty flag. The edits were made on the copy, so the
    ''' caller's product keeps its values.
    ''' </summary>
    Private Sub OnCancel(ByVal param As Object)
        ShowPopup = False

        PageIsDirty = False
    End Sub


    Private Sub OnSave(ByVal param As Object)
        ' In View mode nothing happens.
        If IsEditMode Then
            If Validate() Then
                ' Validate fails when SelectedProductType is Nothing, so its ID can be read here.
                SelectedProduct.ProductType = SelectedProductType
                SelectedProduct.ProductTypeID = SelectedProductType.ID
                ' Just before each save, the edits are copied onto the instance the caller passed in,
                ' and that instance becomes SelectedProduct. Save and the later ID lookups then work
                ' on the caller's object.
                If SelectedProduct.ID > 0 Then

                    ' VB evaluates these comparisons left to right, so InitialActive = Active =
                    ' False is True when the flag changed. Example: InitialActive True and Active
                    ' False gives (True = False) = False, which is True, so this branch is a
                    ' deactivation.
                    If InitialActive = SelectedProduct.Active = False And SelectedProduct.Active = False Then

                        ' The save is deferred to OnMessageBoxOkcancel, which runs only after the
                        ' user answers.
                        m_CreateAndMaintainInventoryProduct.ShowMessageBox(StringTable.Product.ValidationErrorMessages.Deactivation, "Deactivation", MessageBoxButton.YesNo, MessageBoxImage.Question, Nothing, AddressOf Me.OnMessageBoxOkcancel, False, False)

                    ElseIf InitialActive = SelectedProduct.Active = False And SelectedProduct.Active = True Then
                        m_CreateAndMaintainInventoryProduct.ShowMessageBox(StringTable.Product.ValidationErrorMessages.Activation, "Activation", MessageBoxButton.YesNo, MessageBoxImage.Question, Nothing, AddressOf Me.OnMessageBoxOkcancel, False, False)
                    Else
                        ' Active did not change, so the save runs at once without a prompt.
                        SelectedProduct.CopyTo(m_OriginalProduct)
                        SelectedProduct = m_OriginalProduct
                        SelectedProduct.Save()
                        EventService.GetEvent(Of SavePageUpdateTime).Publish(Nothing)
                        Dim a As New StatusMessageEventArgs(StringTable.Product.InformationalMessages.ProductSaveSuccess, StatusMessageTypeEnum.Informational)
                        EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(a)
                        ShowPopup = False
                        PageIsDirty = False
                        RaiseEvent SaveButtonPressed()
                        SaveFoodSubcategoryLink()


                    End If
                Else
                    ' New products skip the activation prompt and always save directly, with a
                    ' fixed success text.
                    SelectedProduct.CopyTo(m_OriginalProduct)
                    SelectedProduct = m_OriginalProduct
                    SelectedProduct.Save()

                    ShowPopup = False
                    PageIsDirty = False
                    PostStatusMessage("A new Product has been added successfully.")

                    RaiseEvent SaveButtonPressed()
                    SaveFoodSubcategoryLink()
                End If

            Else
                ' On failure the error summary is shown and the popup stays open with the page
                ' still dirty.
                IsValidationErrorSummaryVisible = True
                PageIsDirty = True
            End If
        End If
    End Sub


    Private Sub OnMessageBoxOkcancel(Param As MessageBoxButtonPressedEventArgs)
        ' Any answer other than Yes leaves the popup open with the edits unsaved.
        If (Param.Result = MessageBoxResult.Yes) Then
            SelectedProduct.CopyTo(m_OriginalProduct)
            SelectedProduct = m_OriginalProduct
            SelectedProduct.Save()
            ' The save does not change InitialActive, so the same test as in OnSave picks the
            ' matching success message.
            If InitialActive = SelectedProduct.Active = False And SelectedProduct.Active = False Then
                PostStatusMessage(StringTable.Product.InformationalMessages.DeactivationSuccess)
            ElseIf InitialActive = SelectedProduct.Active = False And SelectedProduct.Active = True Then
                PostStatusMessage(StringTable.Product.InformationalMessages.ActivationSuccess)
            End If

            ShowPopup = False
            PageIsDirty = False
            RaiseEvent SaveButtonPressed()
            SaveFoodSubcategoryLink()


        End If
    End Sub

    Private Sub SaveFoodSubcategoryLink()
        ' This runs after each product save. It only adds or updates the link. Leaving
        ' the subcategory empty never removes an existing link.
        Dim foodType = FoodSubcategoryProduct.GetFoodSubcategoryToProductbyProductId(SelectedProduct.ID)
        If (SelectedFoodSubCategory IsNot Nothing) Then
            If (foodType IsNot Nothing) Then
                foodType.FoodSubcategoryID = SelectedFoodSubCategory.ID
            Else
                foodType = New FoodSubcategoryProduct With {.FoodSubcategoryID = SelectedFoodSubCategory.ID, .ProductID = SelectedProduct.ID}
            End If
            foodType.Save()
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Starts from a clean error set and adds an error for each failing rule without stopping
    ''' early. It then returns the base class's IsValid.
    ''' </summary>
    Function Validate() As Boolean
        ClearAllValidationErrors()

        If SelectedProductType Is Nothing Then
            AddValidationError("SelectedProductType", StringTable.Product.ValidationErrorMessages.ProductTypeRequired, MessageType.Erratum)
            RaisePropertyChanged("SelectedProductType")
        End If

        If SelectedProduct.Name Is Nothing OrElse String.IsNullOrEmpty(SelectedProduct.Name) Then
            AddValidationError("Name", StringTable.Product.ValidationErrorMessages.ProductNameRequired, MessageType.Erratum)
            RaisePropertyChanged("Name")
        Else
            ' The duplicate-name search runs only for a new product and only within the selected
            ' type. Renaming an existing product is not checked here.
            If SelectedProduct.ID = 0 Then
                Dim producttypeidlist As New List(Of Integer)
                If SelectedProductType IsNot Nothing Then
                    producttypeidlist.Add(SelectedProductType.ID)
                    Dim allProductsOfSameType = Product.SearchProducts(Nothing, SelectedProduct.Name, producttypeidlist)
                    If allProductsOfSameType.Count > 0 Then
                        AddValidationError("Name", StringTable.Product.ValidationErrorMessages.DuplicatedProductName, MessageType.Erratum)
                        RaisePropertyChanged("Name")
                    End If
                End If
            End If
        End If
        ' Loads all products, keeps those with the same MCHItemID, then leaves out the product
        ' being edited. Example: editing product 7 when only it holds that MCH ID gives a count of
        ' 0. A new product (ID 0) using an MCH ID held by product 3 gives 1 and an error.
        If Not String.IsNullOrWhiteSpace(MCHItemID) Then
            Dim allProduct = Product.SearchProducts(Nothing, "", Nothing)
            Dim selectedProducts = allProduct.Where(Function(_P) _P.MCHItemID = MCHItemID).ToList
            If selectedProducts.Count > 0 Then
                Dim NotProductID As Double = m_Product.ID
                Dim dupeMCH = selectedProducts.Where(Function(_M) _M.ID <> NotProductID).Count
                If dupeMCH > 0 Then
                    AddValidationError("MCHItemID", StringTable.Product.ValidationErrorMessages.DupeMCHID, MessageType.Erratum)
                End If
            End If
        End If

        ' Applies the same rule and exclusion of the edited product to CAPWarehouseID.
        If Not String.IsNullOrWhiteSpace(CAPWarehouseID) Then
            Dim allProduct = Product.SearchProducts(Nothing, "", Nothing)
            Dim selectedProducts = allProduct.Where(Function(_P) _P.CAPWarehouseID = CAPWarehouseID).ToList
            If selectedProducts.Count > 0 Then
                Dim NotProductID As Double = m_Product.ID
                Dim dupeCap = selectedProducts.Where(Function(_M) _M.ID <> NotProductID).Count
                If dupeCap > 0 Then
                    AddValidationError("CAPWarehouseID", StringTable.Product.ValidationErrorMessages.DupeCAPID, MessageType.Erratum)
                End If
            End If
        End If

        ' A food subcategory can belong to only one product. The error is added only when the
        ' product currently holding the subcategory has a different ID.
        If Not IsNothing(m_SelectedFoodSubCategory) Then

            Dim currentProductWithThatSubCat = Tormevo.Model.DataServicesFactory.GetFoodDataService().GetProductByFoodSubCategoryID(m_SelectedFoodSubCategory.ID)
            If Not IsNothing(currentProductWithThatSubCat) Then
                If currentProductWithThatSubCat.ID <> m_Product.ID Then
                    AddValidationError("SelectedFoodSubCategory", "This Food Subcategory is already associated with a different product.", MessageType.Erratum)
                End If
            End If

        End If

        Return IsValid


    End Function

End Class
