' Provides a view model for creating or editing a rebate contract for a formula supplier
' (manufacturer). It loads a contract into bindable properties, builds and trims product rows
' through a search popup and a delete confirmation, attaches scanned documents, edits the
' supplier's mailing address and writes everything back on save. There are three constructors: a
' blank new contract, an existing contract, and a forecast-modelling mode. In forecast-modelling
' mode a component name must first be captured by a helper popup, whose capture event starts the
' save again. Dirtiness is pooled from this model, the address control and the threaded comments,
' and it gates the Save command. Validation runs through Validate, keyed by property name, and
' CheckPreSaveValidation fills in any field not yet checked before ContinueSave persists the data
' and navigates back.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Service.Common.Proxy.DAL.Definition
Imports Tormevo.Framework.Security

Public Class DefineRebateContract
    Inherits ViewModelBase

#Region "Fields"

    Private m_ProductDetails As ObservableCollection(Of ProductDetailsVM)
    Private m_ProductSearchVM As ProductSearchForRebateContract
    Private m_ContractID As String
    Private m_MailingAddressVM As AddressControlVM
    Private m_ContractStartDate As DateTime?
    Private m_ContractEndDate As DateTime?
    Private m_AccountNumber As String
    Private m_Manufacturers As IList(Of Model.FormulaSupplier)
    Private m_SelectedManufacturer As Model.FormulaSupplier
    Private m_Description As String
    Private m_RebateContract As RebateContract
    ''' <summary>
    ''' Created with the instance, so ScanningDialogsVM and the scanned-document handlers never see
    ''' Nothing.
    ''' </summary>
    Private m_ScanningDialogsVM As ScanningDialogsControlVM = New ScanningDialogsControlVM()
    ''' <summary>
    ''' Turned on by the parameterless constructor and turned off by InitializetoModify, so Clear is
    ''' offered for new contracts only.
    ''' </summary>
    Private m_IsClearEnabled As Boolean ' by default is false
    Private m_IsSaveEnabled As Boolean = True ' by default is true
    Private m_ShowPopup As Boolean
    Private m_rebateContractsList As List(Of RebateContract)
    Private m_AuditDetailsVM As AuditDetails
    ''' <summary>
    ''' Set only by the forecast constructor. It makes ContinueSave demand a component name and save
    ''' a ForecastComponentRebateContractChange after the contract.
    ''' </summary>
    Private m_IsForecastComponentRebateContractChangeRelated As Boolean
    ''' <summary>
    ''' Either the change passed to the forecast constructor or one built by ContinueSave on the
    ''' first save without one. Later saves update this same instance.
    ''' </summary>
    Private m_ForecastcomponentRebateContractchange As ForecastComponentRebateContractChange
    Private m_PrintLabelsPopup As PrintLabels
    Private m_ForecastComponentRebateContractChangeVM As ForecastComponentRebateContractChangeHelperClass
    Private m_ThreadedCommentsVM As ThreadedComments
    ''' <summary>
    ''' Lazy cache filled on first read of RebateCalculations, keyed by algorithm ID.
    ''' </summary>
    Private m_RebateCalculations As Dictionary(Of Integer, String)
    Private m_FileProcessConfigVM As BatchFileProcessConfig

#End Region

    Public Sub New()
        ' Defaults for a brand-new contract. The address view model is created before PageIsDirty
        ' is reset, because the PageIsDirty setter writes to m_MailingAddressVM when it is given
        ' False.
        ListenforErrorChanges = True
        Me.HelpLink = Help.Define_Rebate_Contract
        Manufacturers = Model.FormulaSupplier.GetAllRebateFormulaSuppliers
        m_MailingAddressVM = New AddressControlVM
        ' Removing before adding keeps a single subscription even if this wiring runs again on the
        ' same instance.
        RemoveHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        AddHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        m_MailingAddressVM.IsValidationActive = True
        IsClearEnabled = True ' Set it to by default true
        ' The end date is taken from TormevoDate.AddMonths(12). Both date setters validate and
        ' mark the page dirty, which is why the dirty flag is reset right after.
        ContractStartDate = TormevoDate.Today
        ContractEndDate = TormevoDate.AddMonths(12)
        PageIsDirty = False
        MessageBoxVM = New MessageBoxVM
    End Sub

    ''' <summary>
    ''' Edit constructor. All page state comes from InitializetoModify, which also leaves the page
    ''' clean, and the message box is attached afterwards.
    ''' </summary>
    Public Sub New(_rebateContract As RebateContract, _rebateContractsList As List(Of RebateContract))
        m_rebateContractsList = _rebateContractsList
        ' Sets initial values on the page
        InitializetoModify(_rebateContract)
        MessageBoxVM = New MessageBoxVM
    End Sub

    Public Sub New(ByVal forecastComponentRebateContractchange As ForecastComponentRebateContractChange)
        ' Runs the parameterless constructor first for defaults and the address control. With a
        ' change supplied, InitializetoModify then overwrites those values and resets the dirty
        ' flag. Without one, the page stays dirty, so Save is enabled immediately.
        Me.New()
        PageIsDirty = True
        ForecastComponentRebateContractChangeVM = New ForecastComponentRebateContractChangeHelperClass
        MessageBoxVM = New MessageBoxVM
        ' Shares this page's message box with the helper so its prompts appear in the same place.
        ForecastComponentRebateContractChangeVM.MessageBoxVM = Me.MessageBoxVM
        ' When the helper captures a name, the whole save is rerun, including validation.
        AddHandler ForecastComponentRebateContractChangeVM.ForecastComponentRebateContractChangeNameCaptured, AddressOf RebateContractchangeForecastComponentNameCaptured
        m_IsForecastComponentRebateContractChangeRelated = True
        m_ForecastcomponentRebateContractchange = forecastComponentRebateContractchange
        ' Prefilling the name lets ContinueSave skip the name popup when editing an existing
        ' change.
        If forecastComponentRebateContractchange IsNot Nothing Then ForecastComponentRebateContractChangeVM.Name = forecastComponentRebateContractchange.ForecastComponent.Name
        If forecastComponentRebateContractchange IsNot Nothing Then
            Dim __rebateContract As RebateContract = RebateContract.GetRebateContractbyId(forecastComponentRebateContractchange.RebateContractID)
            ' Loaded with no filters (all three arguments Nothing) before the contract is put on
            ' the page.
            m_rebateContractsList = RebateContract.GetRebateContractsForForecastModeling(Nothing, Nothing, Nothing)
            InitializetoModify(__rebateContract)
        End If
    End Sub

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            ' Read-only state comes from SecurityManager for the forecasting rebate contracts
            ' module.
            Return SecurityManager.IsReadOnly(SecurityLegacy.SecuredModule.ForecastingRebateContracts, False)
        End Get
    End Property

    Public Property ForecastComponentRebateContractChangeVM As ForecastComponentRebateContractChangeHelperClass
        Get
            Return m_ForecastComponentRebateContractChangeVM
        End Get
        Set(value As ForecastComponentRebateContractChangeHelperClass)
            m_ForecastComponentRebateContractChangeVM = value
            RaisePropertyChanged("ForecastComponentRebateContractChangeVM")
        End Set
    End Property

    Public ReadOnly Property AuditDetailsVM As AuditDetails
        Get
            ' Built only once a contract is loaded or created. For a new page this returns Nothing
            ' until the scanner or a save creates m_RebateContract.
            If m_AuditDetailsVM Is Nothing AndAlso m_RebateContract IsNot Nothing Then
                InitializeAuditDetails()
            End If
            Return m_AuditDetailsVM
        End Get
    End Property

    Public Property IsClearEnabled As Boolean  ' Property for the Clear button
        Get
            Return m_IsClearEnabled
        End Get
        Set(value As Boolean)
            m_IsClearEnabled = value
            RaisePropertyChanged("IsClearEnabled")
        End Set
    End Property

    Public ReadOnly Property ScanningDialogsVM As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    Public ReadOnly Property IsScannedDocumentListButtonEnabled As Boolean
        Get
            ' True only for a loaded or created contract that already holds at least one scanned
            ' document. The scanner and list callbacks raise a change for it.
            Return m_RebateContract IsNot Nothing AndAlso m_RebateContract.ScannedDocuments.Count > 0
        End Get
    End Property

    Public Property Manufacturers As IList(Of Model.FormulaSupplier)
        Get
            Return m_Manufacturers
        End Get
        Set(ByVal value As IList(Of Model.FormulaSupplier))
            m_Manufacturers = value
            RaisePropertyChanged("Manufacturers")
        End Set
    End Property

    Public Property SelectedManufacturer As Model.FormulaSupplier
        Get
            Return m_SelectedManufacturer
        End Get
        Set(ByVal value As Model.FormulaSupplier)
            ' Choosing a supplier replaces the address control with one built from the supplier's
            ' stored address when it has a mailing address ID, or a blank one otherwise. Setting
            ' Nothing keeps the current control, which is why OnClear blanks its fields itself.
            m_SelectedManufacturer = value
            PageIsDirty = True
            If m_SelectedManufacturer IsNot Nothing Then
                If m_SelectedManufacturer.MailingAddressID.HasValue Then
                    MailingAddressVM = New AddressControlVM(m_SelectedManufacturer.Address, AddressType.Mailing, False)
                Else
                    MailingAddressVM = New AddressControlVM()
                End If
                ' The new address control needs the print-label handler wired again. Both names
                ' are raised because the address control was swapped through the property.
                RemoveHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
                AddHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
            End If
            RaisePropertyChanged("SelectedManufacturer", "MailingAddressVM")
        End Set
    End Property

    Public Property ProductDetails As ObservableCollection(Of ProductDetailsVM)
        Get
            If m_ProductDetails Is Nothing Then m_ProductDetails = New ObservableCollection(Of ProductDetailsVM)
            Return m_ProductDetails
        End Get
        Set(ByVal Value As ObservableCollection(Of ProductDetailsVM))
            ' Dirty is set only when the row count changes. For example, replacing three rows with
            ' three other rows does not mark the page dirty, while replacing them with two does.
            If Value IsNot Nothing AndAlso Value.Count <> m_ProductDetails.Count Then PageIsDirty = True
            m_ProductDetails = Value
            RaisePropertyChanged("ProductDetails")
        End Set
    End Property

    Public Property ProductSearchVM As ProductSearchForRebateContract
        Get
            Return m_ProductSearchVM
        End Get
        Set(ByVal Value As ProductSearchForRebateContract)
            m_ProductSearchVM = Value
            RaisePropertyChanged("ProductSearchVM")
        End Set
    End Property

    Public Property ContractID As String
        Get
            Return m_ContractID
        End Get
        Set(ByVal Value As String)
            m_ContractID = Value
            PageIsDirty = True
            RaisePropertyChanged("ContractID")
        End Set
    End Property

    Public Property MailingAddressVM As AddressControlVM
        Get
            Return m_MailingAddressVM
        End Get
        Set(ByVal Value As AddressControlVM)
            m_MailingAddressVM = Value
            RaisePropertyChanged("MailingAddressVM")
        End Set
    End Property

    Public Overrides Property PageIsDirty As Boolean
        Get
            ' The page counts as dirty if this model, the address control or the comments are
            ' dirty. Reading it also creates the comments view model through its lazy getter.
            Return MyBase.PageIsDirty OrElse m_MailingAddressVM.PageIsDirty OrElse ThreadedCommentsVM.PageIsDirty
        End Get
        Set(value As Boolean)
            ' Clearing resets this model and the address control but not the comments, so unsaved
            ' comments keep the page dirty. Setting True touches only the base flag.
            If Not value Then
                m_MailingAddressVM.PageIsDirty = value
            End If
            MyBase.PageIsDirty = value
        End Set
    End Property

    Public Property ContractStartDate As DateTime?
        Get
            Return m_ContractStartDate
        End Get
        Set(value As DateTime?)
            m_ContractStartDate = value
            PageIsDirty = True

            ' Only presence is checked for the start date. Changing it does not revalidate the end
            ' date against it.
            Validate("ContractStartDate")
            RaisePropertyChanged("ContractStartDate")
        End Set
    End Property

    Public Property ContractEndDate As DateTime?
        Get
            Return m_ContractEndDate
        End Get
        Set(value As DateTime?)
            m_ContractEndDate = value
            PageIsDirty = True

            ' The end date must be strictly after the start date, so an end date equal to the
            ' start date is rejected.
            Validate("ContractEndDate")
            RaisePropertyChanged("ContractEndDate")
        End Set

    End Property

    Public Property Description As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
            PageIsDirty = True
            RaisePropertyChanged("Description")
        End Set
    End Property

    Public Property AccountNumber As String
        Get
            Return m_AccountNumber
        End Get
        Set(value As String)
            m_AccountNumber = value
            PageIsDirty = True
            RaisePropertyChanged("AccountNumber")
        End Set
    End Property

    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            ' Created on first read and kept afterwards. It uses the contract's existing thread ID
            ' when there is one, otherwise an empty thread.
            If m_ThreadedCommentsVM Is Nothing Then
                If m_RebateContract IsNot Nothing Then
                    If m_RebateContract.CommentThreadID.HasValue Then
                        m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_RebateContract.CommentThreadID.Value})
                    Else
                        m_ThreadedCommentsVM = New ThreadedComments
                    End If
                Else
                    m_ThreadedCommentsVM = New ThreadedComments
                End If
                ' Any add, edit or delete of a comment copies the comments' dirty state onto the
                ' page.
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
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

    Public Property PrintLabels() As PrintLabels
        Get
            Return m_PrintLabelsPopup

        End Get
        Set(ByVal value As PrintLabels)
            m_PrintLabelsPopup = value
            RaisePropertyChanged("PrintLabels")
        End Set
    End Property

    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            ' Address errors are appended, so the error summary and IsValid checks also cover the
            ' mailing address.
            Return MyBase.ValidationErrors.Concat(m_MailingAddressVM.ValidationErrors)
        End Get
    End Property

    Public ReadOnly Property IsRebateCalculationVisible As Boolean
        Get
            ' The rebate calculation column is hidden when the system is fully EBT.
            ' InitializetoModify also skips loading the row's calculation in that case.
            Return Not SystemConfiguration.Current.IsFullyEBT
        End Get
    End Property

    Public ReadOnly Property IsEBTVersion As Boolean
        Get
            Return SystemConfiguration.Current.IsEBTEnabled
        End Get
    End Property

    Public ReadOnly Property RebateCalculations As Dictionary(Of Integer, String)
        Get
            If m_RebateCalculations Is Nothing Then
                m_RebateCalculations = Algorithm.GetNamesByAlgorithmDomainID(Model.Lookup.AlgorithmDomain.Domain.Rebate)
            End If
            Return m_RebateCalculations
        End Get
    End Property

    Public Property FileProcessConfigVM As BatchFileProcessConfig
        Get
            Return m_FileProcessConfigVM
        End Get
        Set(value As BatchFileProcessConfig)
            m_FileProcessConfigVM = value
            RaisePropertyChanged("FileProcessConfigVM")
        End Set
    End Property

    Public ReadOnly Property EditSettingsButtonVisible As Boolean
        Get
            Return Not PageIsReadOnly
        End Get
    End Property

    Public ReadOnly Property AttachScannedDocument As ICommand
        Get
            ' Each read builds a new command object. Attaching is blocked while the page is
            ' read-only.
            Dim a = New System.Action(Of Object)(AddressOf OnScannedDocument)
            Dim p = New System.Predicate(Of Object)(Function()
                                                        Return Not PageIsReadOnly
                                                    End Function)
            Return New RelayCommand(a, p)
        End Get
    End Property

    Public ReadOnly Property ScannedDocumentListCommand As ICommand
        Get
            Dim action = New System.Action(Of Object)(AddressOf OnScannedDocumentList)
            ' No predicate needed. Always enabled so user can view as readonly
            Return New RelayCommand(action)
        End Get
    End Property

    Public ReadOnly Property OnSave() As ICommand
        Get
            ' Save is enabled only when something changed and the page is not read-only.
            Return New RelayCommand(AddressOf OnSaveClicked, Function() PageIsDirty And Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OnProductAdd() As ICommand
        Get
            Dim Action = New System.Action(Of Object)(AddressOf OnProductAddClicked)
            ' The predicate returns True unless the page is read-only.
            Dim Predicate = New System.Predicate(Of Object)(Function() If(PageIsReadOnly, False, True))

            Return New RelayCommand(Action, Predicate)
        End Get
    End Property

    Public ReadOnly Property OnClearCommand() As ICommand
        Get
            Dim clear = New System.Action(Of Object)(AddressOf OnClear)
            ' No predicate, so Clear can always run. Its button state is driven separately by
            ' IsClearEnabled.
            Return New RelayCommand(clear)
        End Get
    End Property

    Public ReadOnly Property OnCancel As ICommand
        Get
            Dim action = New System.Action(Of Object)(AddressOf OnPopupCancel)
            ' No predicate needed. Always enabled so user can view as readonly
            Return New RelayCommand(action)
        End Get
    End Property

    ''' <summary>
    ''' Back navigation is used both by Cancel and after a successful save. When opened from
    ''' BuildForecastModel, a fresh BuildForecastModel for the same forecast model ID is published
    ''' and nothing else runs.
    ''' </summary>
    Private Sub OnPopupCancel(param As Object)
        If ParentVM IsNot Nothing Then
            If TypeOf (ParentVM) Is BuildForecastModel Then
                EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(New BuildForecastModel(DirectCast(ParentVM, BuildForecastModel).ForecastModel.ID))
                Return
            End If
        End If
        ' Coming from the modify screen publishes a new ModifyRebateContract so that list is
        ' rebuilt. Any other origin publishes Nothing to go back generically.
        If NavigationManager.Current.PreviousView = "ModifyRebateContract" Then
            EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(New ModifyRebateContract)
        Else
            EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)

        End If
    End Sub

    Private Sub OnDeleteRow(e As Object)
        Dim x = DirectCast(e, ProductDetailsVM)
        ' The row is passed through the message box so OnConfirmDelete knows which row to remove.
        ShowMessageBox(String.Format(StringTable.Food.FarmersMarket.SeasonMaintenance.PromptMessages.ConfirmDelete), "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, x, AddressOf OnConfirmDelete, False, False)
    End Sub

    Private Sub OnConfirmDelete(e As MessageBoxButtonPressedEventArgs)

        ' Only a Yes answer removes the row, matched by reference, and it marks the page dirty.
        If e.Result = MessageBoxResult.Yes Then
            Dim x = DirectCast(e.PassedParameter, ProductDetailsVM)
            ProductDetails.Remove(x)
            PageIsDirty = True
            RaisePropertyChanged("ProductDetails")

        End If
    End Sub

    Public ReadOnly Property OnDeleteCommand() As ICommand
        Get
            Dim action = New System.Action(Of Object)(AddressOf OnDeleteRow)
            Dim predicate = New System.Predicate(Of Object)(Function() If(PageIsReadOnly, False, True))
            Return New RelayCommand(action, predicate)
        End Get
    End Property

    Public ReadOnly Property ConfigureProcessCommand() As ICommand
        Get
            Dim action = New System.Action(Of Object)(AddressOf OnConfigureProcess)
            Dim predicate = New System.Predicate(Of Object)(Function() If(PageIsReadOnly, False, True))
            Return New RelayCommand(action, predicate)
        End Get
    End Property

    Private Sub OnConfigureProcess(ByVal o As Object)
        ' Get the FTP config info for the selected manufactuer
        Dim FtpConfig As FtpConfig = Nothing
        ' With no supplier selected, the missing-supplier error is added and the popup is not
        ' opened.
        If SelectedManufacturer IsNot Nothing Then
            ' Looks up the FTP configuration already stored for this supplier. A missing one is
            ' replaced by a new supplier-delivery configuration below.
            FtpConfig = FtpConfig.GetFtpConfigByFormulaSupplierID(SelectedManufacturer.ID)
        Else
            Validate("SelectedManufacturer")
            IsValidationErrorSummaryVisible = True
            Return
        End If
        If FtpConfig Is Nothing Then
            FtpConfig = New FtpConfig() With {.FtpConfigTypeID = Model.Lookup.FtpConfigTypes.FormulaSupplierDelivery}
        End If
        FileProcessConfigVM = New BatchFileProcessConfig(FtpConfig) With {.AppPermissionCode = SecurityLegacy.SecuredModule.RebateContracts}
        ' ShowPopup is set False before the SaveComplete handler is attached and True after, so
        ' the popup opens only once the handler is in place.
        FileProcessConfigVM.ShowPopup = False
        AddHandler FileProcessConfigVM.SaveComplete, AddressOf OnSaveFormulaSupplerToFtpConfig
        FileProcessConfigVM.ShowPopup = True
    End Sub

#Region "Private Methods"

    Private Sub InitializetoModify(RebateContract As RebateContract)
        ' Sets up the page from an existing contract. The supplier must appear exactly once in the
        ' loaded list, because Single throws for zero or several matches.
        ListenforErrorChanges = True
        Me.HelpLink = Help.Define_Rebate_Contract

        m_RebateContract = RebateContract
        ' Load the manufacturers, and preselect the one associated with the rebate contract
        Manufacturers = Model.FormulaSupplier.GetAllRebateFormulaSuppliers

        Dim Manufacturer = Manufacturers.Where(Function(y) y.ID = m_RebateContract.FormulaSupplier.ID).Single
        ' The setter builds an address control and marks the page dirty. The control is replaced
        ' again below from the supplier's Address, whether or not a mailing address ID is set.
        SelectedManufacturer = Manufacturer

        ContractID = m_RebateContract.ContractId
        Description = m_RebateContract.Description
        ' Set up the address control for this manufacturer's mailing address
        m_MailingAddressVM = New AddressControlVM(Manufacturer.Address, AddressType.Mailing, False)
        RemoveHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        AddHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        m_MailingAddressVM.IsValidationActive = True

        ContractStartDate = m_RebateContract.ContractStartDate
        ContractEndDate = m_RebateContract.ContractEndDate
        AccountNumber = m_RebateContract.AccountNumber
        ' Editing an existing contract disables Clear.
        IsClearEnabled = False

        ' Set up the product DataGrid
        For Each _RebateContractDetail In m_RebateContract.RebateContractDetails
            ' Each stored detail becomes one grid row. The subcategory supplies the category,
            ' subcategory and unit names, and the UPC lookup supplies the display text.
            Dim productdetailvm As New ProductDetailsVM
            Dim subcategory As FoodSubcategory = FoodSubcategory.GetFoodSubcategory(_RebateContractDetail.FoodSubcategoryID)
            productdetailvm.UPCDescription = UPC.GetUpc(_RebateContractDetail.UPCID, Nothing).UpcDisplay
            productdetailvm.ID = _RebateContractDetail.ID
            productdetailvm.EffectiveStartDate = _RebateContractDetail.EffectiveStartDate
            productdetailvm.RebateAmount = _RebateContractDetail.RebateAmount
            productdetailvm.WholesalePrice = _RebateContractDetail.WholeSaleAmount
            productdetailvm.SubCategoryDescription = subcategory.Description
            productdetailvm.SubCategoryID = _RebateContractDetail.FoodSubcategoryID
            productdetailvm.Category = subcategory.FoodCategory.Description
            productdetailvm.UOM = subcategory.UnitOfMeasure.Name
            productdetailvm.UPCID = _RebateContractDetail.UPCID
            productdetailvm.PackageSize = _RebateContractDetail.PackageSize
            If IsRebateCalculationVisible() Then
                ' Preselects the calculation whose ID matches the stored AlgorithmID. When no
                ' match exists, the row is left with Nothing.
                Dim selectedrebatecalculation As Algorithm = productdetailvm.RebateCalculations.Where(Function(_item) _item.ID = _RebateContractDetail.AlgorithmID).FirstOrDefault()
                productdetailvm.SelectedRebateCalculation = selectedrebatecalculation
            End If
            ' Any later edit of a loaded row marks the page dirty.
            AddHandler productdetailvm.PropertyChanged, Sub() PageIsDirty = True
            ProductDetails.Add(productdetailvm)
        Next

        RaisePropertyChanged("SelectedManufacturer")
        ' Every setter above marked the page dirty, so it is reset to show a freshly loaded
        ' contract as unchanged.
        PageIsDirty = False
    End Sub

    Private Sub RebateContractchangeForecastComponentNameCaptured()
        ' Reruns validation and the save now that the helper holds a name.
        OnSaveClicked(Nothing)
    End Sub

    Private Sub InitializeAuditDetails()

        ' Creation and last-modified users are resolved from their app user IDs with two separate
        ' lookups.
        m_AuditDetailsVM = New AuditDetails()
        m_AuditDetailsVM.CreatedDate = m_RebateContract.CreatedDate
        m_AuditDetailsVM.CreatedByUser = AppUser.GetUser(m_RebateContract.CreatedByAppUserID).UserName
        m_AuditDetailsVM.LastModifiedDate = m_RebateContract.LastModifiedDate
        m_AuditDetailsVM.LastModifiedByUser = AppUser.GetUser(m_RebateContract.LastModifiedByAppUserID).UserName

    End Sub

    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        If m_ThreadedCommentsVM IsNot Nothing Then
            ' Copies the comments' state. A False value also clears this model's and the address
            ' control's flags through the PageIsDirty setter.
            PageIsDirty = m_ThreadedCommentsVM.PageIsDirty
        End If
    End Sub

    Private Sub OnScannedDocument(param As Object)
        ' An unsaved page gets an empty contract so scanned documents have a collection to go
        ' into. ContinueSave later reuses this same instance.
        If m_RebateContract Is Nothing Then
            m_RebateContract = New RebateContract
        End If
        m_ScanningDialogsVM.OpenScannerDialog(m_RebateContract.ScannedDocuments, AddressOf OnScannerSaveButtonPressed, Nothing)
    End Sub

    Private Sub OnScannedDocumentList(param As Object)
        ' Always enabled. It reads the documents of m_RebateContract directly.
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(m_RebateContract.ScannedDocuments, AddressOf OnScannedDocumentListSaveButtonPressed, Nothing)
    End Sub

    Private Sub OnScannedDocumentListSaveButtonPressed()
        ' Viewing or editing the list only refreshes the list button state and does not mark the
        ' page dirty.
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub

    Private Sub OnScannerSaveButtonPressed()
        ' New scans mark the page dirty so Save becomes available.
        PageIsDirty = True
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub

    Private Sub OnClear(ByVal NavigateTo As Object)
        ContractID = Nothing
        AccountNumber = Nothing
        ' Dates go back to today and one year ahead. Product rows, scanned documents and comments
        ' are left as they are, and the setters leave the page dirty.
        ContractEndDate = TormevoDate.Today.AddYears(1)
        ContractStartDate = TormevoDate.Today
        Description = String.Empty
        SelectedManufacturer = Nothing
        If m_MailingAddressVM IsNot Nothing Then
            With m_MailingAddressVM
                ' Validation is paused while the address is blanked, so emptying the fields does
                ' not raise required-field errors, and then it is restored.
                .IsValidationActive = False
                .StreetAddress1 = String.Empty
                .StreetAddress2 = String.Empty
                .City = String.Empty
                .State = Nothing
                .ZipCode = String.Empty
                .County = Nothing
                .IsValidationActive = True
            End With
        Else
            ' Set up the address control for this manufacturer's mailing address
            m_MailingAddressVM = New AddressControlVM
            RemoveHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
            AddHandler MailingAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        End If

    End Sub

    Private Sub OnProductAddClicked(ByVal NavigateTo As Object)
        ' Errors are cleared first so IsValid reflects only the start-date check and a
        ' missing end date. The search popup is limited to the contract's start and end dates.
        ClearAllValidationErrors()

        Validate("ContractStartDate")
        If Not ContractEndDate.HasValue Then Validate("ContractEndDate")

        ' When valid, both dates have values, so .Value is safe. A new search view model and
        ' handler are created on each click.
        If IsValid Then
            ClearAllValidationErrors()
            IsValidationErrorSummaryVisible = False
            ProductSearchVM = New ProductSearchForRebateContract(ContractStartDate.Value, ContractEndDate.Value)
            ProductSearchVM.MessageBoxVM = MessageBoxVM
            AddHandler m_ProductSearchVM.OnAddClicked, AddressOf OnAddClicked
            m_ProductSearchVM.ShowPopup = True
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnSaveClicked(ByVal NavigateTo As Object)
        ' Errors are cleared before the pre-save checks, so IsValid reflects only this save
        ' attempt.
        ClearAllValidationErrors()

        CheckPreSaveValidation()
        ' Any exception from ContinueSave is caught and reported as a failed-save status message
        ' instead of propagating.
        Try
            If Not IsValid Then
                IsValidationErrorSummaryVisible = True
            Else
                IsValidationErrorSummaryVisible = False
                ContinueSave()
            End If
        Catch ex As Exception
            PostStatusMessage(StringTable.DefineRebateContract.InformationalMessages.SaveFailed)
        End Try
    End Sub

    Private Sub ContinueSave()
        ' In forecast mode with no name yet, the name popup opens and the save stops here. The
        ' name-captured event later calls OnSaveClicked again.
        If m_IsForecastComponentRebateContractChangeRelated AndAlso String.IsNullOrEmpty(ForecastComponentRebateContractChangeVM.Name) Then
            ForecastComponentRebateContractChangeVM.ShowPopup = True
            Return
        End If

        If m_RebateContract Is Nothing Then
            m_RebateContract = New RebateContract()
        End If

        ' Set the scalar properties on the Rebate Contract
        m_RebateContract.Description = Description
        m_RebateContract.FormulaSupplierID = SelectedManufacturer.ID
        m_RebateContract.ContractId = ContractID
        m_RebateContract.AccountNumber = AccountNumber
        ' The pre-save validation guarantees both dates have values here.
        m_RebateContract.ContractStartDate = ContractStartDate.Value
        m_RebateContract.ContractEndDate = ContractEndDate.Value
        m_RebateContract.IsForecastingModel = m_IsForecastComponentRebateContractChangeRelated
        Dim success As Boolean = False
        If m_RebateContract.ScannedDocuments IsNot Nothing Then
            ' Scanned documents are stamped with the contract's current ID and saved through
            ' FileService before the contract itself is saved.
            For Each item In m_RebateContract.ScannedDocuments
                item.RebateContractID = m_RebateContract.ID
            Next
            Services.FileService.Current.SaveFiles(Of RebateContractScannedDocument)(m_RebateContract.ScannedDocuments)
        End If

        ' Save the manufacturer
        SelectedManufacturer.Address = MailingAddressVM.Address
        Model.FormulaSupplier.InsertOrUpdateFormulaSupplier(SelectedManufacturer)
        ' Update the product information
        m_RebateContract.RebateContractDetails.Clear()

        ' The detail list is rebuilt from the grid on every save. Each row carries its ID, which
        ' is the stored detail ID for rows loaded by InitializetoModify.
        For Each __productDetailVM As ProductDetailsVM In ProductDetails
            Dim __rebateContractDetail As RebateContractDetail = New RebateContractDetail
            If m_RebateContract IsNot Nothing Then
                __rebateContractDetail.RebateContractID = m_RebateContract.ID
                __rebateContractDetail.ID = __productDetailVM.ID
            End If
            __rebateContractDetail.RebateAmount = __productDetailVM.RebateAmount
            __rebateContractDetail.WholeSaleAmount = __productDetailVM.WholesalePrice
            __rebateContractDetail.EffectiveStartDate = __productDetailVM.EffectiveStartDate
            __rebateContractDetail.FoodSubcategoryID = __productDetailVM.SubCategoryID
            __rebateContractDetail.UPCID = __productDetailVM.UPCID
            ' AlgorithmID is set only when a calculation is selected.
            If __productDetailVM.SelectedRebateCalculation IsNot Nothing Then
                __rebateContractDetail.AlgorithmID = __productDetailVM.SelectedRebateCalculation.ID
            End If
            __rebateContractDetail.PackageSize = __productDetailVM.PackageSize

            ' Add the rebate contract detail to the current rebate contract
            m_RebateContract.RebateContractDetails.Add(__rebateContractDetail)
        Next
        ' The comment thread is saved first, and its ID is copied onto the contract only when that
        ' save succeeds.
        success = m_ThreadedCommentsVM.SaveCommentThread(False)
        If success Then
            m_RebateContract.CommentThreadID = m_ThreadedCommentsVM.CommentThreadID
        End If

        ' The page is marked clean before the contract is saved, so navigating back afterwards is
        ' not treated as leaving unsaved changes.
        PageIsDirty = False
        Dim __updatedRebateContract As RebateContract = RebateContract.SaveOrUpdateRebateContract(m_RebateContract)

        ' In forecast mode the change record is linked to the ID returned by the save. The first
        ' save creates a rebate-contract-type component with the captured name, and later saves
        ' rename the existing one.
        If m_IsForecastComponentRebateContractChangeRelated Then
            If m_ForecastcomponentRebateContractchange Is Nothing Then
                Dim forecastComponent As New ForecastComponent With {.ctForecastComponentTypeID = CType(Lookup.ForecastComponentType.Type.RebateContract, Integer), .Name = ForecastComponentRebateContractChangeVM.Name}
                m_ForecastcomponentRebateContractchange = New ForecastComponentRebateContractChange With {.ForecastComponent = forecastComponent, .RebateContractID = __updatedRebateContract.ID}
            Else
                m_ForecastcomponentRebateContractchange.ForecastComponent.Name = m_ForecastComponentRebateContractChangeVM.Name
                m_ForecastcomponentRebateContractchange.RebateContractID = __updatedRebateContract.ID
            End If
            m_ForecastcomponentRebateContractchange.Save()
        End If
        PostStatusMessage(StringTable.DefineRebateContract.InformationalMessages.SaveSuccess)
        ' A completed save navigates back in the same way as Cancel.
        OnPopupCancel(Nothing)

    End Sub

    Private Sub OnCancelClicked(ByVal NavigateTo As Object)
        ' Uses the same back navigation as the Cancel command.
        OnPopupCancel(Nothing)
    End Sub

    Private Sub OnAddClicked(productdetails As ProductDetailsVM)
        If m_ProductDetails IsNot Nothing Then
            ' Rows are duplicates when both UPCID and EffectiveStartDate match. The same UPC with
            ' a different start date is accepted as a new row. Rows are added only when the
            ' collection already exists.
            If m_ProductDetails.Where(Function(_item) _item.UPCID = productdetails.UPCID And _item.EffectiveStartDate = productdetails.EffectiveStartDate).Any Then
                PostStatusMessage(StringTable.DefineRebateContract.InformationalMessages.ProductAlreadyAdded)
            Else
                m_ProductDetails.Add(productdetails)
                PageIsDirty = True
            End If
        End If
    End Sub

    Private Sub OnSaveFormulaSupplerToFtpConfig()
        ' The supplier is linked only to a configuration that already has a positive ID, meaning
        ' one the popup saved. The supplier selected when the save completes is used.
        If FileProcessConfigVM.FtpConfigModel.ID > 0 Then
            ' Set up the manufacturer-to-ftpconfig relationship
            FormulaSupplierToFtpConfig.InsertOrUpdateFormulaSupplierToFtpConfig(FileProcessConfigVM.FtpConfigModel, SelectedManufacturer.ID)
        End If
    End Sub

    Protected Sub OnPrintMailingAddress(Parameter As Address)
        ' The address argument is not read. The label uses the current MailingAddressVM and the
        ' selected supplier.
        Dim bIsValid As Boolean = True

        ' Validate the state before trying to print a label
        Validate("SelectedManufacturer")
        ' Printing needs a selected supplier and a valid address. Otherwise the error summary is
        ' shown and no popup opens.
        If HasError("SelectedManufacturer") Then bIsValid = False

        If Not MailingAddressVM.IsValid Then
            bIsValid = False
        End If

        If bIsValid Then
            Dim __mailingLabels = New List(Of MailingLabel)


            ' A label is added only when the first street line is non-empty. Otherwise the print
            ' popup still opens, with an empty list.
            If MailingAddressVM.Address.StreetAddress1.Length > 0 Then

                __mailingLabels.Add(New MailingLabel With
                               {
                                   .MailingAddress = MailingAddressVM.Address,
                                   .Name = SelectedManufacturer.Name,
                                   .ContactLastName = String.Empty,
                                   .ContactFirstName = String.Empty,
                                   .ContactTitle = String.Empty
                               })

            End If
            PrintLabels = New PrintLabels(__mailingLabels)
            PrintLabels.ShowPopup = True
            ' The completion handler is attached after the popup is shown. It only posts a status
            ' message.
            AddHandler PrintLabels.PrintButtonPressed, AddressOf OnPrintLabelsPopupClosed
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub


    Private Sub OnPrintLabelsPopupClosed()
        PostStatusMessage("Mailing Label Print/Export Complete")
    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        ' Only properties not yet checked are validated here, so results already produced by the
        ' property setters are reused.
        If Not HasBeenValidated("ContractEndDate") Then
            Validate("ContractEndDate")
        End If
        If Not HasBeenValidated("ContractStartDate") Then
            Validate("ContractStartDate")
        End If
        If Not HasBeenValidated("Description") Then
            Validate("Description")
        End If

        If Not HasBeenValidated("SelectedManufacturer") Then
            Validate("SelectedManufacturer")
        End If
        If Not HasBeenValidated("ContractID") Then
            Validate("ContractID")
        End If

        ' Address errors are always cleared and recomputed, whatever state they were in before.
        MailingAddressVM.ClearAllValidationErrors()
        m_MailingAddressVM.CheckPreSaveValidation()
    End Sub

    Public Sub Validate(ByVal propertyName As String)
        ' Old errors for the property are dropped before its single rule runs. An unknown name
        ' just clears its errors and raises a change.
        ClearValidationErrors(propertyName)
        Select Case propertyName

            Case "ContractStartDate"
                If Not ContractStartDate.HasValue Then
                    AddValidationError(propertyName, StringTable.DefineRebateContract.ValidationErrorMessages.InValidContractStartDate, MessageType.Erratum)
                End If
            Case "ContractEndDate"
                If Not ContractEndDate.HasValue Then
                    AddValidationError(propertyName, StringTable.DefineRebateContract.ValidationErrorMessages.InValidContractEndDate, MessageType.Erratum)
                Else
                    ' The order is checked only when both dates exist. A missing start date is
                    ' left to the start-date rule.
                    If ContractStartDate.HasValue Then
                        If Not ContractEndDate.Value > ContractStartDate.Value Then
                            AddValidationError(propertyName, StringTable.DefineRebateContract.ValidationErrorMessages.ContractEndDate, MessageType.Erratum)
                        End If
                    End If
                End If
            Case "Description"
                If String.IsNullOrWhiteSpace(Description) Then
                    AddValidationError(propertyName, StringTable.DefineRebateContract.ValidationErrorMessages.Description, MessageType.Erratum)
                End If
            Case "SelectedManufacturer"
                If SelectedManufacturer Is Nothing Then
                    AddValidationError(propertyName, StringTable.DefineRebateContract.ValidationErrorMessages.Manufacturer, MessageType.Erratum)
                End If
            Case "ContractID"
                If String.IsNullOrEmpty(ContractID) Then
                    AddValidationError(propertyName, StringTable.DefineRebateContract.ValidationErrorMessages.ContractId, MessageType.Erratum)
                End If

        End Select

        ' Raising the change makes bound controls query the updated errors for this property.
        RaisePropertyChanged(propertyName)
    End Sub

#End Region
End Class
