''' <summary>
''' Base of the inventory audit screens (the audit and its invoices): the audit being worked on,
''' which the child screens share.
''' </summary>
Public Class InventoryAuditVM
    Inherits AuditedViewModelBase(Of Model.InventoryAudit)

    Private m_SelectedInventoryAuditAssessment As Object

    Public Sub New(InventoryAuditID As Integer)
        MyBase.New(If(InventoryAuditID = 0, New Model.InventoryAudit(), Model.InventoryAudit.GetInventoryAudit(InventoryAuditID)))
    End Sub

    ''' <summary>The audit; a new one belongs to the investigation.</summary>
    Public Sub New(InventoryAuditID As Integer, InvestigationID As Integer)
        Me.New(InventoryAuditID)
        If Base.ID = 0 Then Base.InvestigationID = InvestigationID
        NavFromInvestigation = True
    End Sub

    ''' <summary>Another screen of the same audit.</summary>
    Public Sub New(Model As InventoryAuditVM)
        MyBase.New(Model.Base)
        NavFromInvestigation = Model.NavFromInvestigation
        PageIsDirty = Model.PageIsDirty
    End Sub

    ''' <summary>The audit can be changed until it is completed.</summary>
    Public ReadOnly Property IsEnabled As Boolean
        Get
            Return Not Base.CompletedByAppUserID.HasValue
        End Get
    End Property

    Public Property CompletedDate As Date?
        Get
            Return Base.CompletedDate
        End Get
        Set(value As Date?)
            Base.CompletedDate = value
            RaisePropertyChanged("CompletedDate")
        End Set
    End Property

    Public Property CompletedByAppUserID As Integer?
        Get
            Return Base.CompletedByAppUserID
        End Get
        Set(value As Integer?)
            Base.CompletedByAppUserID = value
            RaisePropertyChanged("CompletedByAppUserID")
            RaisePropertyChanged("IsEnabled")
        End Set
    End Property

    ''' <summary>Date of the first visit; a second visit needs it.</summary>
    Public Property Date1 As Date?
        Get
            Return Base.Date1
        End Get
        Set(value As Date?)
            Base.Date1 = value
            RaisePropertyChanged("Date1")
        End Set
    End Property

    ''' <summary>Date of the second visit.</summary>
    Public Property Date2 As Date?
        Get
            Return Base.Date2
        End Get
        Set(value As Date?)
            Base.Date2 = value
            RaisePropertyChanged("Date2")
        End Set
    End Property

    Public Property CommentThreadID As Integer
        Get
            Return Base.CommentThreadID
        End Get
        Set(value As Integer)
            Base.CommentThreadID = value
            RaisePropertyChanged("CommentThreadID")
        End Set
    End Property

    Public ReadOnly Property InvestigationID As Integer
        Get
            Return Base.InvestigationID
        End Get
    End Property

    Public Property SelectedInventoryAuditAssessment As Object
        Get
            Return m_SelectedInventoryAuditAssessment
        End Get
        Set(value As Object)
            m_SelectedInventoryAuditAssessment = value
            RaisePropertyChanged("SelectedInventoryAuditAssessment")
        End Set
    End Property
    Private m_FormulaSuppliers As List(Of Model.FormulaSupplier)
    ''' <summary>The formula suppliers an invoice can name, read once.</summary>
    Public ReadOnly Property FormulaSuppliers As List(Of Model.FormulaSupplier)
        Get
            If m_FormulaSuppliers Is Nothing Then m_FormulaSuppliers = Model.FormulaSupplier.GetAllFormulaSuppliers()
            Return m_FormulaSuppliers
        End Get
    End Property

    Private m_GrocerySuppliers As List(Of Model.GrocerySupplier)
    ''' <summary>The grocery suppliers an invoice can name, read once.</summary>
    Public ReadOnly Property GrocerySuppliers As List(Of Model.GrocerySupplier)
        Get
            If m_GrocerySuppliers Is Nothing Then m_GrocerySuppliers = Model.GrocerySupplier.GetAllGrocerySuppliers()
            Return m_GrocerySuppliers
        End Get
    End Property

    ''' <summary>True when the audit was opened from its investigation; going back returns there.</summary>
    Public Property NavFromInvestigation As Boolean

    ''' <summary>True while an item is being added or the form reset, which turns on (or, on the invoice page, off) the item rules.</summary>
    Protected Property AddingItem As Boolean

#Region "Audit lines"

    Private m_InventoryAuditDetails As List(Of InventoryAuditDetailVM)
    ''' <summary>The audit's lines, each with its invoices.</summary>
    Public ReadOnly Property InventoryAuditDetails As List(Of InventoryAuditDetailVM)
        Get
            If m_InventoryAuditDetails Is Nothing Then
                If Base.InventoryAuditDetails Is Nothing Then Base.InventoryAuditDetails = New List(Of Model.InventoryAuditDetail)
                m_InventoryAuditDetails = Base.InventoryAuditDetails.Select(Function(d) New InventoryAuditDetailVM(d, Me)).ToList()
            End If
            Return m_InventoryAuditDetails
        End Get
    End Property

    ''' <summary>The audit's lines as stored; the duplicate checks run against them.</summary>
    Public ReadOnly Property UPCRows As List(Of Model.InventoryAuditDetail)
        Get
            If Base.InventoryAuditDetails Is Nothing Then Base.InventoryAuditDetails = New List(Of Model.InventoryAuditDetail)
            Return Base.InventoryAuditDetails
        End Get
    End Property

    Private Sub RefreshDetails()
        m_InventoryAuditDetails = Nothing
        RaisePropertyChanged("InventoryAuditDetails", "UPCRows")
    End Sub

    ''' <summary>Adds a line for the product (a UPC) or, when none is chosen, for the food subcategory.</summary>
    Protected Sub AddDetail(FoodCategory As Model.FoodCategory, FoodSubCategory As Model.FoodSubcategory, Product As Model.UPC)
        Dim detail As New Model.InventoryAuditDetail With {.InventoryAuditID = Base.ID, .InventoryAuditInvoices = New List(Of Model.InventoryAuditInvoice)}
        If Product IsNot Nothing Then
            detail.UPC = Product
            detail.UPCID = Product.ID
        ElseIf FoodSubCategory IsNot Nothing Then
            detail.FoodSubcategory = FoodSubCategory
            detail.FoodSubCategoryID = FoodSubCategory.ID
        End If
        UPCRows.Add(detail)
        RefreshDetails()
        PageIsDirty = True
    End Sub

    ''' <summary>Takes the line, with its invoices, off the audit.</summary>
    Protected Sub DeleteDetail(Detail As InventoryAuditDetailVM)
        UPCRows.Remove(Detail.Base)
        RefreshDetails()
        PageIsDirty = True
    End Sub

    Private m_SelectedFoodCategory As Model.FoodCategory
    ''' <summary>The food category of the line to add.</summary>
    Public Property SelectedFoodCategory As Model.FoodCategory
        Get
            Return m_SelectedFoodCategory
        End Get
        Set(value As Model.FoodCategory)
            m_SelectedFoodCategory = value
            If m_SelectedFoodSubCategory IsNot Nothing AndAlso (value Is Nothing OrElse m_SelectedFoodSubCategory.FoodCategoryID <> value.ID) Then SelectedFoodSubCategory = Nothing
            RaisePropertyChanged("SelectedFoodCategory")
        End Set
    End Property

    Private m_SelectedFoodSubCategory As Model.FoodSubcategory
    ''' <summary>The food subcategory of the line to add.</summary>
    Public Property SelectedFoodSubCategory As Model.FoodSubcategory
        Get
            Return m_SelectedFoodSubCategory
        End Get
        Set(value As Model.FoodSubcategory)
            m_SelectedFoodSubCategory = value
            RaisePropertyChanged("SelectedFoodSubCategory")
        End Set
    End Property

    Private m_SelectedProduct As Model.UPC
    ''' <summary>The product (UPC) of the line to add; found from UPCEntry.</summary>
    Public Property SelectedProduct As Model.UPC
        Get
            Return m_SelectedProduct
        End Get
        Set(value As Model.UPC)
            m_SelectedProduct = value
            RaisePropertyChanged("SelectedProduct")
        End Set
    End Property

    Private m_UPCEntry As String
    ''' <summary>The UPC code typed; the product with exactly that code becomes SelectedProduct.</summary>
    Public Property UPCEntry As String
        Get
            Return m_UPCEntry
        End Get
        Set(value As String)
            m_UPCEntry = value
            If String.IsNullOrWhiteSpace(value) Then
                SelectedProduct = Nothing
            Else
                SelectedProduct = Model.UPC.FindUpcs(New Model.UpcSearchFilter With {.UPCCode = value.Trim()}).FirstOrDefault(Function(u) String.Equals(u.Code, value.Trim(), StringComparison.OrdinalIgnoreCase))
            End If
            RaisePropertyChanged("UPCEntry")
        End Set
    End Property

    ''' <summary>Empties the item entry fields.</summary>
    Protected Sub ClearUPCSearch()
        m_UPCEntry = Nothing
        m_SelectedProduct = Nothing
        m_SelectedFoodSubCategory = Nothing
        m_SelectedFoodCategory = Nothing
        RaisePropertyChanged("UPCEntry", "SelectedProduct", "SelectedFoodSubCategory", "SelectedFoodCategory")
    End Sub

#End Region

#Region "Header"

    ''' <summary>The audit's status.</summary>
    Public Property SelectedInventoryAuditStatus As Model.Lookup.InventoryAuditStatus
        Get
            Return Model.Configuration.Current.InventoryAuditStatuses.FirstOrDefault(Function(l) Base.InventoryAuditStatusID.HasValue AndAlso l.ID = Base.InventoryAuditStatusID.Value)
        End Get
        Set(value As Model.Lookup.InventoryAuditStatus)
            Base.InventoryAuditStatusID = If(value Is Nothing, CType(Nothing, Integer?), value.ID)
            PageIsDirty = True
            RaisePropertyChanged("SelectedInventoryAuditStatus")
        End Set
    End Property

    ''' <summary>Where the audited prices come from.</summary>
    Public Property SelectedInventoryAuditDataSource As Model.Lookup.InventoryAuditDataSources
        Get
            Return Model.Configuration.Current.InventoryAuditDataSources.FirstOrDefault(Function(l) Base.InventoryAuditDataSourceID.HasValue AndAlso l.ID = Base.InventoryAuditDataSourceID.Value)
        End Get
        Set(value As Model.Lookup.InventoryAuditDataSources)
            Base.InventoryAuditDataSourceID = If(value Is Nothing, CType(Nothing, Integer?), value.ID)
            PageIsDirty = True
            RaisePropertyChanged("SelectedInventoryAuditDataSource")
        End Set
    End Property

    ''' <summary>The price factor level used.</summary>
    Public Property SelectedInventoryAuditPriceFactorLevel As Model.Lookup.InventoryAuditPriceFactorLevels
        Get
            Return Model.Configuration.Current.InventoryAuditPriceFactorLevels.FirstOrDefault(Function(l) Base.InventoryAuditPriceFactorLevelID.HasValue AndAlso l.ID = Base.InventoryAuditPriceFactorLevelID.Value)
        End Get
        Set(value As Model.Lookup.InventoryAuditPriceFactorLevels)
            Base.InventoryAuditPriceFactorLevelID = If(value Is Nothing, CType(Nothing, Integer?), value.ID)
            PageIsDirty = True
            RaisePropertyChanged("SelectedInventoryAuditPriceFactorLevel")
        End Set
    End Property

    ''' <summary>The vendor's price survey in effect on the first visit (today before it); Nothing when there is none.</summary>
    Public ReadOnly Property PriceSurvey As Model.PriceSurvey
        Get
            If VendorShell.CurrentVendor Is Nothing Then Return Nothing
            Return Model.PriceSurvey.GetCurrentPriceSurvey(VendorShell.CurrentVendor.ID, If(Date1, Model.TormevoDate.Today))
        End Get
    End Property

#End Region

#Region "Invoices"

    ''' <summary>Puts the invoice under its line.</summary>
    Protected Sub AddInvoice(Invoice As InventoryAuditInvoiceVM)
        Dim detail = Invoice.InventoryAuditDetail
        If detail Is Nothing OrElse detail.Base Is Nothing Then Return
        If detail.Base.InventoryAuditInvoices Is Nothing Then detail.Base.InventoryAuditInvoices = New List(Of Model.InventoryAuditInvoice)
        Invoice.Base.InventoryAuditDetailID = detail.ID
        detail.Base.InventoryAuditInvoices.Add(Invoice.Base)
        detail.InventoryAuditInvoices.Add(New InventoryAuditInvoiceVM(Invoice.Base, detail))
    End Sub

    ''' <summary>Puts the edited copy's values onto the listed invoice, moving it when the copy is under another line.</summary>
    Protected Sub UpdateInvoice(EditedCopy As InventoryAuditInvoiceVM, Original As Model.InventoryAuditInvoice)
        RemoveInvoice(Original)
        For Each [property] In GetType(Model.InventoryAuditInvoice).GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0)
            [property].SetValue(Original, [property].GetValue(EditedCopy.Base))
        Next
        AddInvoice(New InventoryAuditInvoiceVM(Original, EditedCopy.InventoryAuditDetail))
    End Sub

    ''' <summary>Takes the invoice off whichever line holds it.</summary>
    Protected Sub RemoveInvoice(Invoice As Model.InventoryAuditInvoice)
        For Each detail In InventoryAuditDetails
            If detail.Base.InventoryAuditInvoices IsNot Nothing AndAlso detail.Base.InventoryAuditInvoices.Remove(Invoice) Then
                detail.InventoryAuditInvoices = detail.InventoryAuditInvoices.Where(Function(i) i.Base IsNot Invoice).ToList()
            End If
        Next
    End Sub

    ''' <summary>Sets each line's invoiced quantity and total from its invoices.</summary>
    Protected Sub UpdateSummaryFields()
        For Each detail In InventoryAuditDetails
            Dim invoices = If(detail.Base.InventoryAuditInvoices, New List(Of Model.InventoryAuditInvoice))
            detail.InvoiceQuantity = invoices.Sum(Function(i) i.QuantityReceived)
            detail.InvoicedTotal = invoices.Sum(Function(i) i.QuantityReceived * detail.PriceFactor.GetValueOrDefault())
        Next
    End Sub

    ''' <summary>Reads the formula suppliers again after one was added or changed.</summary>
    Protected Sub UpdateFormulaSupplier(Supplier As Model.FormulaSupplier)
        m_FormulaSuppliers = Nothing
        RaisePropertyChanged("FormulaSuppliers")
    End Sub

    ''' <summary>Reads the grocery suppliers again after one was added or changed.</summary>
    Protected Sub UpdateGrocerySupplier(Supplier As Model.GrocerySupplier)
        m_GrocerySuppliers = Nothing
        RaisePropertyChanged("GrocerySuppliers")
    End Sub

#End Region

#Region "Load, save, navigation, scanning"

    ''' <summary>Reads the audit again as stored, dropping the changes made on the page.</summary>
    Public Sub Load()
        If Base.ID > 0 Then Base = Model.InventoryAudit.GetInventoryAudit(Base.ID)
        RefreshDetails()
        PageIsDirty = False
        RaisePropertyChanged("SelectedInventoryAuditStatus", "SelectedInventoryAuditDataSource", "SelectedInventoryAuditPriceFactorLevel", "Date1", "Date2", "CompletedDate")
    End Sub

    ''' <summary>Stores the audit with its lines, invoices and scanned documents.</summary>
    Public Sub Save()
        Base.Save()
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Goes on with NavigateAction; with unsaved changes the user is asked first: Yes saves (and goes on once the
    ''' save left nothing unsaved), No drops the changes (through LoadAction, when given) and goes on, Cancel stays.
    ''' </summary>
    Protected Sub Navigate(SaveAction As Action, NavigateAction As Action, Optional LoadAction As Action = Nothing)
        If Not PageIsDirty Then
            NavigateAction()
            Return
        End If
        ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Question,
                       Sub(e As MessageBoxButtonPressedEventArgs)
                           If e.Result = MessageBoxResult.Yes Then
                               SaveAction()
                               If Not PageIsDirty Then NavigateAction()
                           ElseIf e.Result = MessageBoxResult.No Then
                               If LoadAction IsNot Nothing Then LoadAction()
                               PageIsDirty = False
                               NavigateAction()
                           End If
                       End Sub, False)
    End Sub

    Private ReadOnly m_ScanningDialogsVM As New ScanningDialogsControlVM
    ''' <summary>The scanner and scanned-document dialogs of the audit.</summary>
    Public ReadOnly Property ScanningDialogsVM As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    ''' <summary>Opens the scanner; the scanned pages join the audit's documents.</summary>
    Protected Sub ScanDocument()
        If Base.ScannedDocuments Is Nothing Then Base.ScannedDocuments = New List(Of Model.ScannedDocument)
        m_ScanningDialogsVM.OpenScannerDialog(Base.ScannedDocuments, Sub() PageIsDirty = True)
    End Sub

    ''' <summary>Lists the audit's scanned documents.</summary>
    Protected Sub ViewScanDocuments()
        If Base.ScannedDocuments Is Nothing Then Base.ScannedDocuments = New List(Of Model.ScannedDocument)
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(Base.ScannedDocuments, Sub() PageIsDirty = True)
    End Sub

#End Region
End Class
