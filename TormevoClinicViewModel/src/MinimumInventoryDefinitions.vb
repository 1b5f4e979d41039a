' Loads, edits and saves the minimum inventory and price survey definitions for one peer group at
' a time. Choosing a peer group runs a background load that fetches food categories and the
' group's stored vendor minimum inventory, then builds a tree of category, subcategory and
' definition nodes. MinimumInventoryRules flattens that tree into grid rows on each read, and
' SaveInventoryModel flattens it into detail records for the database. Saving or copying to other
' peer groups runs on a background task. These tasks write the same tree that was last loaded, so
' the tree must be built before saving or copying.
Imports System.Linq
Imports System.Collections.Generic
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Logging
Imports Tormevo.Clinic.ViewModel.Lookup

Public Class MinimumInventoryDefinitions
    Inherits ViewModelBase
    Implements INotShowVendorHeader

#Region "Fields"
    ''' <summary>
    ''' Food categories with their subcategories, loaded on the background thread. The rule grid,
    ''' the tree build and the save all read this list to find a category's first subcategory ID.
    ''' </summary>
    Private m_FoodCategoryModels As IList(Of FoodCategory)
    ''' <summary>
    ''' Stored inventory for the loaded peer group, or Nothing if none exists. SaveInventoryModel
    ''' reuses its ID only when saving back to that same group.
    ''' </summary>
    Private m_VendorMinimumInventoryModel As VendorMinimumInventory
    Private m_CanSave As Boolean
#End Region

#Region "Properties"
    ''' <summary>
    ''' Holds the created and modified audit stamps of the loaded inventory. It is replaced only
    ''' when an inventory record exists.
    ''' </summary>
    Public Property AuditDetailsVM As AuditDetails
    Private m_MaintainInventoryCopyPeerGroupVM As MaintainInventoryCopyPeerGroup

    Public Property MaintainInventoryCopyPeerGroup() As MaintainInventoryCopyPeerGroup
        Get
            Return m_MaintainInventoryCopyPeerGroupVM
        End Get
        Set(value As MaintainInventoryCopyPeerGroup)
            m_MaintainInventoryCopyPeerGroupVM = value
            Me.RaisePropertyChanged("MaintainInventoryCopyPeerGroup")
        End Set
    End Property

    Private m_MaintainInventoryPackageTypeVM As MaintainInventoryPackageTypeVM

    Public Property MaintainInventoryPackageTypeVM() As MaintainInventoryPackageTypeVM
        Get
            ' Created on first read, so bindings never receive Nothing unless a caller assigns it.
            If (m_MaintainInventoryPackageTypeVM Is Nothing) Then
                m_MaintainInventoryPackageTypeVM = New MaintainInventoryPackageTypeVM()
            End If
            Return m_MaintainInventoryPackageTypeVM
        End Get
        Set(value As MaintainInventoryPackageTypeVM)
            m_MaintainInventoryPackageTypeVM = value
            Me.RaisePropertyChanged("MaintainInventoryPackageTypeVM")
        End Set
    End Property
    ''' <summary>
    ''' Peer group whose data is loaded in the tree, set on the worker thread. It can lag behind
    ''' m_SelectedPeerGroupID while a discard-changes prompt is open.
    ''' </summary>
    Private m_CurrentPeerGroupID As Int32

    Private m_SelectedPeerGroupID As Int32
    Public Property SelectedPeerGroupID() As Integer
        Get
            Return m_SelectedPeerGroupID
        End Get
        Set(value As Integer)
            ' Re-selecting the same group returns early, so no reload and no dirty-page prompt
            ' happen.
            If (m_SelectedPeerGroupID = value) Then
                Return
            End If
            ' The new ID is stored before the dirty check. Whichever prompt answer is given, a
            ' later reload therefore uses the newly chosen group.
            m_SelectedPeerGroupID = value
            Me.OnSelectedPeerGroupChanged(m_SelectedPeerGroupID)
        End Set
    End Property

    Private m_PeerGroups As Dictionary(Of Int32, String)
    Public ReadOnly Property PeerGroups() As Dictionary(Of Int32, String)
        Get
            ' Built lazily and cached once it is non-null. If the model returns Nothing, the field
            ' stays Nothing and the lookup is tried again on the next read.
            If (m_PeerGroups Is Nothing) Then
                Dim lPeerGroups As List(Of Model.PeerGroup) = Model.PeerGroup.GetPeerGroupsExcludingMAR()
                If (lPeerGroups IsNot Nothing) Then
                    ' Entries are inserted in name order and keyed by ID. ToDictionary throws if
                    ' two groups share an ID.
                    m_PeerGroups = lPeerGroups.OrderBy(Function(e) e.Name).ToDictionary(Function(e) e.ID, Function(e) e.Name)
                End If
            End If
            Return m_PeerGroups
        End Get
    End Property

    Public ReadOnly Property CanSave() As Boolean
        Get
            ' Depends on both flags. The PageIsDirty setter raises the change notification for
            ' this property because it has no backing field.
            Return (PageIsDirty And IsValid)
        End Get
    End Property

    Private m_MinimumInventoryFoodCategoryTreeNodes As ThreadSafeObservableCollection(Of MinimumInventoryFoodCategoryTreeNode)
    Public Property MinimumInventoryFoodCategoryTreeNodes() As ThreadSafeObservableCollection(Of MinimumInventoryFoodCategoryTreeNode)
        Get
            Return m_MinimumInventoryFoodCategoryTreeNodes
        End Get
        Set(value As ThreadSafeObservableCollection(Of MinimumInventoryFoodCategoryTreeNode))
            m_MinimumInventoryFoodCategoryTreeNodes = value
            RaisePropertyChanged("MinimumInventoryFoodCategoryTreeNodes")
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt on every read rather than cached, so RefreshMinimumInventoryRules only needs to
    ''' raise a change notification. Category-minimum nodes give one row only when Quantity is above
    ''' zero. Other nodes give one row per inventory definition in each subcategory. A subcategory
    ''' that has survey definitions but no inventory definitions gives one survey-only row with
    ''' quantity zero.
    ''' </summary>
    Public ReadOnly Property MinimumInventoryRules() As ThreadSafeObservableCollection(Of MinimumInventoryRule)
        Get
            Dim minimumInventoryRule As New ThreadSafeObservableCollection(Of MinimumInventoryRule)
            If Not MinimumInventoryFoodCategoryTreeNodes Is Nothing Then
                For Each foodCategoryNode As MinimumInventoryFoodCategoryTreeNode In MinimumInventoryFoodCategoryTreeNodes

                    If (foodCategoryNode.IsCategoryMinimum) Then
                        If (foodCategoryNode.Quantity > 0) Then
                            Dim rule As MinimumInventoryRule = New MinimumInventoryRule()
                            rule.FoodCategoryId = foodCategoryNode.FoodCategoryId
                            ' A category-level rule is filed under the category's first
                            ' subcategory. For example, category 5 with subcategories 12 and 13
                            ' gives FoodSubcategoryId 12. Single throws unless exactly one loaded
                            ' category has this ID.
                            rule.FoodSubcategoryId =
                                (From _FC In m_FoodCategoryModels
                                Where _FC.ID = foodCategoryNode.FoodCategoryId
                                Select _FC.FoodSubcategories(0).ID).Single
                            rule.FoodCategoryDescription = foodCategoryNode.Description
                            rule.FoodSubcategoryDescription = "All"
                            rule.PeerGroupId = foodCategoryNode.PeerGroupId
                            rule.VendorMinimumInventoryId = foodCategoryNode.VendorMinimumInventoryId
                            rule.Quantity = foodCategoryNode.Quantity
                            rule.IsCategoryMinimum = foodCategoryNode.IsCategoryMinimum
                            rule.IsVariety = foodCategoryNode.IsVariety
                            rule.VarietyComment = foodCategoryNode.VarietyComment
                            rule.InventoryDefinitionTypeID = 0
                            rule.SurveyDefinitionTypeID = 0


                            ' Category-level rows carry no UPC or package settings, because those
                            ' belong only to subcategory definitions.
                            rule.UPCID = Nothing
                            rule.MinimumStockingRequirementlkPackageTypeID = Nothing
                            rule.IsCalculateNTEByPackageType = False
                            minimumInventoryRule.Add(rule)
                        End If
                    Else
                        For Each foodSubcategoryNode As MinimumInventoryFoodSubcategoryTreeNode In foodCategoryNode.MinimumInventoryFoodSubcategoryTreeNodes
                            If (foodSubcategoryNode.InventorySubcategoryDefinitions.Count > 0) Then
                                For Each foodSubcategoryNodeDefinition As MinimumInventoryFoodSubcategoryTreeNodeDefinition In foodSubcategoryNode.InventorySubcategoryDefinitions
                                    Dim rule As MinimumInventoryRule = New MinimumInventoryRule()
                                    rule.FoodCategoryId = foodCategoryNode.FoodCategoryId
                                    rule.FoodSubcategoryId = foodSubcategoryNode.FoodSubcategoryId
                                    rule.FoodCategoryDescription = foodCategoryNode.Description
                                    rule.FoodSubcategoryDescription = foodSubcategoryNode.Description
                                    rule.Quantity = foodSubcategoryNodeDefinition.Quantity
                                    rule.PackageTypeName = foodSubcategoryNodeDefinition.PackageTypeName
                                    rule.IsSurveyOnly = False
                                    minimumInventoryRule.Add(rule)
                                Next
                            End If
                            ' Adds the survey-only marker row only when no inventory rows were
                            ' added above, so a subcategory never shows both kinds of row.
                            If (foodSubcategoryNode.SurveySubcategoryDefinitions.Count > 0 And (foodSubcategoryNode.InventorySubcategoryDefinitions Is Nothing OrElse foodSubcategoryNode.InventorySubcategoryDefinitions.Count = 0)) Then
                                Dim rule As MinimumInventoryRule = New MinimumInventoryRule()
                                rule.FoodCategoryId = foodCategoryNode.FoodCategoryId
                                rule.FoodSubcategoryId = foodSubcategoryNode.FoodSubcategoryId
                                rule.FoodCategoryDescription = foodCategoryNode.Description
                                rule.FoodSubcategoryDescription = foodSubcategoryNode.Description
                                rule.IsSurveyOnly = True
                                rule.Quantity = 0
                                minimumInventoryRule.Add(rule)
                            End If
                        Next
                    End If
                Next
            End If
            Return minimumInventoryRule
        End Get
    End Property
#End Region

#Region "New Methods"
    ''' <summary>
    ''' The page is not made read-only through this property. The getter returns False, and the
    ''' setter stores False whatever value is passed, raising only the notification. Edit rights are
    ''' read from SecurityManager instead.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            m_PageIsReadOnly = False
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    Public Overrides Property PageIsDirty As Boolean
        Get
            Return MyBase.PageIsDirty
        End Get
        Set(value As Boolean)
            MyBase.PageIsDirty = value
            ' IsPeerCopyEnabled and CanSave are computed from PageIsDirty, so the UI is told to
            ' re-read them whenever the flag changes.
            RaisePropertyChanged("IsPeerCopyEnabled")
            RaisePropertyChanged("CanSave")
        End Set
    End Property

    Public ReadOnly Property IsPeerCopyEnabled() As Boolean
        Get
            ' Copying to other peer groups is allowed only when nothing is unsaved and security
            ' entry 20113 is not read-only. This guarantees that the copied tree matches what is
            ' stored.
            Return If(Not Me.PageIsDirty And Not SecurityManager.IsReadOnly(20113, False), True, False)
        End Get
    End Property

    Public ReadOnly Property CustomPageIsReadonly() As Boolean
        Get
            Return SecurityManager.IsReadOnly(20113, False)
        End Get
    End Property

    Public Sub New()
        Me.HelpLink = Help.Minimum_Inventory_and_Price_Survey_Definitions
        ' Help link is set before Initialize, because Initialize may immediately show a message
        ' box for a page with no peer groups.
        Initialize()
    End Sub
#End Region

#Region "Commands"
    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get
            ' Each read returns a new RelayCommand bound to the handler. This property and the
            ' command properties below do not cache the command.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property CancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property PrintInventoryCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPrintInventoryCommand)
        End Get
    End Property

    Public ReadOnly Property PrintSurveyCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPrintSurveyCommand)
        End Get
    End Property

    Public ReadOnly Property CopyDefinitionsCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCopyDefinitionsCommand)
        End Get
    End Property


#End Region

#Region "Methods"
    Private Sub Initialize()
        ' Reading PeerGroups here triggers its lazy load. With no groups, the informational box's
        ' button press goes to OnCancel, which navigates back off the page.
        If (PeerGroups IsNot Nothing AndAlso PeerGroups.Count > 0) Then
            MessageBoxVM = New MessageBoxVM()
        Else
            ShowMessageBox(StringTable.PriceSurvey.InformationalMessages.NoPeerGroupsSetup, "Information", MessageBoxButton.OK, MessageBoxImage.Information, New MessageBoxVM.AButtonPressedEventHandler(AddressOf Me.OnCancel), False)
        End If
    End Sub

    Private Sub OnSelectedPeerGroupChanged(PeerGroupId As Int32)
        ' With unsaved edits, the user is asked first, and the requested group ID travels with the
        ' prompt as its passed parameter. Otherwise the reload starts at once.
        If (PageIsDirty) Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNo, MessageBoxImage.Question, PeerGroupId, New MessageBoxVM.AButtonPressedEventHandler(AddressOf Me.OnSelectedPeerGroupChangeConfirmed), False, False)
        Else
            DoSelectedPeerGroupChanged(PeerGroupId)
        End If
    End Sub

    Private Sub OnSelectedPeerGroupChangeConfirmed(Param As MessageBoxButtonPressedEventArgs)
        ' Without the passed group ID there is nothing to switch to, so the answer is ignored.
        If (Param.PassedParameter Is Nothing) Then
            Return
        End If
        If (Param.Result = MessageBoxResult.Yes) Then
            ' Yes saves the edits under the still-loaded group (m_CurrentPeerGroupID).
            ' OnSaveThread then reloads m_SelectedPeerGroupID, which already holds the new choice.
            ' For example, with group 3 loaded and group 7 picked, Yes saves group 3 and then
            ' loads group 7, while No discards the edits and loads group 7 directly.
            Me.OnSave(Nothing)
        Else
            Me.DoSelectedPeerGroupChanged(CInt(Param.PassedParameter))
        End If
    End Sub

    Private Sub DoSelectedPeerGroupChanged(PeerGroupId As Int32)
        ' Marks the page busy before handing off. The worker clears the flag once the tree is
        ' built.
        IsPageLoading = True
        StartAsynchronousTasks(New Tuple(Of System.Action(Of Object), Object)(AddressOf DoThreadedSelectedPeerGroupChanged, PeerGroupId))
    End Sub

    ''' <summary>
    ''' Runs on the background task with the group ID boxed as Object. It must finish loading models
    ''' before building the tree, because BuildTreeNodes reads both m_FoodCategoryModels and
    ''' m_VendorMinimumInventoryModel.
    ''' </summary>
    Private Sub DoThreadedSelectedPeerGroupChanged(value As Object)
        ' ---- save current peer group ID
        m_CurrentPeerGroupID = CInt(value)

        ' ---- load all food categories
        If (m_FoodCategoryModels Is Nothing OrElse m_FoodCategoryModels.Count > 0) Then
            ' Reloads the full category list from the model, replacing any earlier list.
            m_FoodCategoryModels = FoodCategory.GetAllFoodCategories()
        End If

        ' ---- get vendor minimum inventory
        m_VendorMinimumInventoryModel = VendorMinimumInventory.GetCurrentVendorMinimumInventoryForPriceSurvey(m_CurrentPeerGroupID)

        'Set Audit Details
        InitializeAuditDetails(m_VendorMinimumInventoryModel)
        ' AuditDetailsVM is an auto-property that raises no notification, so the change is raised
        ' explicitly after InitializeAuditDetails.
        RaisePropertyChanged("AuditDetailsVM")

        ' The old tree is dropped before the rebuild, so the earlier group's nodes are never mixed
        ' into the new ones.
        m_MinimumInventoryFoodCategoryTreeNodes = Nothing
        ' ---- build tree nodes
        Me.BuildTreeNodes()
        RaisePropertyChanged("MinimumInventoryFoodCategoryTreeNodes")
        RaisePropertyChanged("MinimumInventoryRules")
        ' Cleared after the build, because filling the nodes may mark the page dirty even though
        ' nothing was edited by the user.
        PageIsDirty = False
        IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Builds one node per food category, then overlays the stored details of each subcategory. If
    ''' a subcategory's first stored detail is a category minimum, the category node takes those
    ''' values and its remaining subcategories are skipped. Otherwise each detail can add a survey
    ''' definition (one per UPC) and an inventory definition (one per package type). Gaps are then
    ''' filled from the subcategory's UPC list, so every UPC or package type appears.
    ''' </summary>
    Private Sub BuildTreeNodes()
        ' Validation errors from the previous group are cleared, because this method adds new ones
        ' for missing system-generated UPC codes.
        ClearAllValidationErrors()
        Dim packageTypes As IList(Of PackageType) = ConfigurationVM.PackageTypes
        Dim minimumInventoryDefinitionTypes As IList(Of MinimumInventoryDefinitionType) = ConfigurationVM.MinimumInventoryDefinitionTypes

        ' ---- create the food category treenodes
        m_MinimumInventoryFoodCategoryTreeNodes = New ThreadSafeObservableCollection(Of MinimumInventoryFoodCategoryTreeNode)()
        For Each foodCategory As FoodCategory In m_FoodCategoryModels
            Dim foodCategoryNode As MinimumInventoryFoodCategoryTreeNode = New MinimumInventoryFoodCategoryTreeNode(foodCategory, Me, minimumInventoryDefinitionTypes, packageTypes)
            ' A node edit raises GridNeedsUpdate, which re-reads MinimumInventoryRules so the grid
            ' follows the tree.
            AddHandler foodCategoryNode.GridNeedsUpdate, AddressOf RefreshMinimumInventoryRules
            m_MinimumInventoryFoodCategoryTreeNodes.Add(foodCategoryNode)
        Next

        ' ---- add vendor minimum inventory details to tree nodes
        If (m_FoodCategoryModels IsNot Nothing AndAlso m_FoodCategoryModels.Count > 0 AndAlso m_VendorMinimumInventoryModel IsNot Nothing) Then
            For Each foodCategoryNode As MinimumInventoryFoodCategoryTreeNode In MinimumInventoryFoodCategoryTreeNodes
                For Each foodSubcategoryNode As MinimumInventoryFoodSubcategoryTreeNode In foodCategoryNode.MinimumInventoryFoodSubcategoryTreeNodes
                    ' Collects every stored detail for this subcategory. One subcategory can hold
                    ' many rows: one per surveyed UPC and one per inventory package type.
                    Dim minimumInventoryDetails As List(Of VendorMinimumInventoryDetail) = (From _Item In m_VendorMinimumInventoryModel.VendorMinimumInventoryDetails
                                                            Where _Item.FoodSubCategoryID = foodSubcategoryNode.FoodSubcategoryId
                                                            Select _Item).ToList()



                    If (minimumInventoryDetails.Count > 0) Then
                        ' The first detail decides the mode. Exit For leaves the subcategory loop,
                        ' so the category node's values come from the first subcategory that has a
                        ' category-minimum detail.
                        If (minimumInventoryDetails.First.IsCategoryMinimum) Then
                            foodCategoryNode.VendorMinimumInventoryId = minimumInventoryDetails.First.ID
                            foodCategoryNode.PeerGroupId = m_VendorMinimumInventoryModel.PeerGroupID
                            foodCategoryNode.IsVariety = minimumInventoryDetails.First.IsVariety
                            foodCategoryNode.VarietyComment = minimumInventoryDetails.First.VarietyComment
                            foodCategoryNode.Quantity = minimumInventoryDetails.First.Quantity
                            foodCategoryNode.IsCategoryMinimum = minimumInventoryDetails.First.IsCategoryMinimum
                            Exit For
                        Else
                            Dim bFirstInventorySurveyTypeofNode As Boolean = True
                            Dim bFirstSurveyTypeofNode As Boolean = True
                            ' The UPC list is fetched at most once or twice per subcategory and is
                            ' shared by the survey and inventory parts below.
                            Dim upcsList As List(Of UPC) = Nothing
                            ' IsLoading stays set while definitions are added, and is cleared at
                            ' the end of this subcategory's processing.
                            foodSubcategoryNode.IsLoading = True
                            For Each minimumInventoryDetail As VendorMinimumInventoryDetail In minimumInventoryDetails
                                If minimumInventoryDetail.SurveyCtMinimumInventoryDefinitionTypeID.HasValue Then
                                    ' Node-level survey settings come only from the first detail
                                    ' that has a survey type. Later survey details only add
                                    ' definitions.
                                    If (bFirstSurveyTypeofNode) Then
                                        If (upcsList Is Nothing) Then
                                            ' The second argument is True exactly when the survey
                                            ' definition type ID is 2. HasValue was checked above,
                                            ' so .Value does not throw.
                                            upcsList = DataServicesFactory.GetFoodDataService().GetUpcsBySubcategoryID(foodSubcategoryNode.FoodSubcategoryId, (minimumInventoryDetail.SurveyCtMinimumInventoryDefinitionTypeID = 2).Value).ToList()
                                        Else
                                            ' A list already fetched by an earlier inventory
                                            ' detail is replaced with the False variant when the
                                            ' survey type is 3.
                                            If (minimumInventoryDetail.SurveyCtMinimumInventoryDefinitionTypeID = 3) Then
                                                upcsList = Nothing
                                                upcsList = (DataServicesFactory.GetFoodDataService().GetUpcsBySubcategoryID(foodSubcategoryNode.FoodSubcategoryId, False))
                                            End If
                                        End If
                                        foodSubcategoryNode.IsCalculateNTEByPackageType = minimumInventoryDetail.CalculateNTEByPackageType
                                        foodSubcategoryNode.VendorMinimumInventoryId = minimumInventoryDetail.ID
                                        foodSubcategoryNode.PeerGroupId = m_VendorMinimumInventoryModel.PeerGroupID
                                        ' FirstOrDefault leaves the selection Nothing if the
                                        ' stored type ID is not among the node's survey types.
                                        foodSubcategoryNode.SelectedSurveyDefinitionType = (From _u In foodSubcategoryNode.SurveyDefinitionTypes
                                                                                           Where _u.ID = minimumInventoryDetail.SurveyCtMinimumInventoryDefinitionTypeID).FirstOrDefault()
                                        bFirstSurveyTypeofNode = False
                                    End If
                                    Dim subCategoryDef As New MinimumInventoryFoodSubcategoryTreeNodeDefinition(foodSubcategoryNode.FoodSubcategoryModel, Me)
                                    subCategoryDef.AvailableonPriceSurvey = minimumInventoryDetail.AvailableonPriceSurvey
                                    subCategoryDef.RequiredOnPriceSurvey = minimumInventoryDetail.RequiredOnPriceSurvey
                                    subCategoryDef.UPCID = minimumInventoryDetail.UPCID
                                    ' A survey detail without a UPC is matched to the
                                    ' subcategory's generated code: category code, then
                                    ' subcategory code, then "00". For example, category code "12"
                                    ' and subcategory code "34" give "123400".
                                    If minimumInventoryDetail.UPCID.IsEmpty Then
                                        Dim strsubcatcode As String = foodSubcategoryNode.FoodSubcategoryModel.FoodCategory.CategoryCode & foodSubcategoryNode.FoodSubcategoryModel.SubcategoryCode & "00"
                                        Dim systemGeneratedUpc = (From _U In upcsList
                                                                        Where _U.Code = strsubcatcode).FirstOrDefault()
                                        If (systemGeneratedUpc IsNot Nothing) Then
                                            subCategoryDef.UPCID = systemGeneratedUpc.ID
                                        Else
                                            ' A missing generated code is reported as a validation
                                            ' error only when the configuration asks for
                                            ' subcategory-level price surveys. Otherwise the
                                            ' definition keeps its empty UPC.
                                            If (SystemConfiguration.Current.IsSubcategoryLevelPriceSurvey) Then
                                                AddValidationError(strsubcatcode, String.Format(StringTable.MinimumInventoryDefinition.ValidationErrorMessages.MissingSystemGeneratedCode, strsubcatcode, foodSubcategoryNode.FoodSubcategoryModel.Description), MessageType.Erratum)
                                            End If
                                        End If
                                    End If


                                    ' For survey types other than 1, the definition shows the
                                    ' matched UPC's code, description and benefit quantity. Its
                                    ' package type name is resolved by Single against the
                                    ' configured package types.
                                    If (minimumInventoryDetail.SurveyCtMinimumInventoryDefinitionTypeID <> 1) Then
                                        Dim VendorMinimumInventoryID = (From _U In upcsList
                                                                        Where _U.ID = subCategoryDef.UPCID).FirstOrDefault
                                        subCategoryDef.UPCCode = VendorMinimumInventoryID.Code
                                        subCategoryDef.UPCDescription = VendorMinimumInventoryID.Description
                                        subCategoryDef.BenefitQuantity = VendorMinimumInventoryID.BenefitQuantity
                                        If (VendorMinimumInventoryID.lkPackageTypeID IsNot Nothing) Then
                                            subCategoryDef.PackageTypeName = (From _PT In ConfigurationVM.PackageTypes
                                                                             Where _PT.ID = VendorMinimumInventoryID.lkPackageTypeID).Single().Name
                                        End If

                                    End If
                                    foodSubcategoryNode.SurveySubcategoryDefinitions.Add(subCategoryDef)
                                End If
                                If minimumInventoryDetail.InventoryCtMinimumInventoryDefinitionTypeID.HasValue Then
                                    ' Stocking type, package type ID and inventory definition type
                                    ' are taken from the first inventory detail only. Type 2 needs
                                    ' the UPC list for the gap fill below, so it is fetched here
                                    ' if the survey part did not already fetch it.
                                    If (bFirstInventorySurveyTypeofNode) Then
                                        If (minimumInventoryDetail.InventoryCtMinimumInventoryDefinitionTypeID = 2) Then
                                            If (upcsList Is Nothing) Then
                                                upcsList = (DataServicesFactory.GetFoodDataService().GetUpcsBySubcategoryID(foodSubcategoryNode.FoodSubcategoryId, True)).ToList()
                                            End If
                                        End If
                                        foodSubcategoryNode.SelectedMinimumStockingType = (From _u In foodSubcategoryNode.MinimumStockingTypes
                                                                                         Where _u.ID = minimumInventoryDetail.MinimumStockingRequirementlkPackageTypeID).FirstOrDefault()
                                        foodSubcategoryNode.MinimumStockingRequirementlkPackageTypeID = minimumInventoryDetail.MinimumStockingRequirementlkPackageTypeID
                                        foodSubcategoryNode.VendorMinimumInventoryId = minimumInventoryDetail.ID
                                        foodSubcategoryNode.PeerGroupId = m_VendorMinimumInventoryModel.PeerGroupID
                                        foodSubcategoryNode.SelectedInventoryDefinitionType = (From _u In foodSubcategoryNode.InventoryDefinitionTypes
                                                                                         Where _u.ID = minimumInventoryDetail.InventoryCtMinimumInventoryDefinitionTypeID).FirstOrDefault()
                                        bFirstInventorySurveyTypeofNode = False
                                    End If

                                    Dim child As New MinimumInventoryFoodSubcategoryTreeNodeDefinition(foodSubcategoryNode.FoodSubcategoryModel, Me)
                                    child.IsVariety = minimumInventoryDetail.IsVariety
                                    child.VarietyComment = minimumInventoryDetail.VarietyComment
                                    child.Quantity = minimumInventoryDetail.Quantity
                                    child.PackageTypeID = minimumInventoryDetail.InventorylkPackageTypeID
                                    If (minimumInventoryDetail.InventoryCtMinimumInventoryDefinitionTypeID = 2) Then
                                        child.PackageTypeName = (From _PT In ConfigurationVM.PackageTypes
                                                           Where _PT.ID = child.PackageTypeID).Single.Name
                                    End If
                                    child.IsHighlighted = False

                                    ' For type 2, definitions are unique per package type. Stored
                                    ' details with package types 7, 7 and 9 yield two children,
                                    ' and the second 7 is dropped. Other types add one child per
                                    ' detail.
                                    If (minimumInventoryDetail.InventoryCtMinimumInventoryDefinitionTypeID = 2) Then
                                        If Not (foodSubcategoryNode.InventorySubcategoryDefinitions.Select(Function(x) x.PackageTypeID).ToList.Contains(minimumInventoryDetail.InventorylkPackageTypeID)) Then
                                            foodSubcategoryNode.InventorySubcategoryDefinitions.Add(child)
                                        End If
                                    Else
                                        foodSubcategoryNode.InventorySubcategoryDefinitions.Add(child)
                                    End If

                                End If
                            Next

                            ' For survey types other than 1, every UPC not yet listed gets a
                            ' definition with both survey flags at their defaults. Checking the
                            ' count first skips the loop when every UPC is already covered.
                            If (foodSubcategoryNode.SelectedSurveyDefinitionType IsNot Nothing AndAlso foodSubcategoryNode.SelectedSurveyDefinitionType.ID <> 1 AndAlso foodSubcategoryNode.SurveySubcategoryDefinitions.Count < upcsList.Count) Then
                                Dim SurveyDefList = foodSubcategoryNode.SurveySubcategoryDefinitions.Select(Function(x) x.UPCID).ToList()
                                For Each _upc In upcsList
                                    If Not (SurveyDefList.Contains(_upc.ID)) Then
                                        Dim subCategoryDefSurveykEY As New MinimumInventoryFoodSubcategoryTreeNodeDefinition(foodSubcategoryNode.FoodSubcategoryModel, Me)
                                        subCategoryDefSurveykEY.UPCID = _upc.ID
                                        subCategoryDefSurveykEY.UPCCode = _upc.Code
                                        subCategoryDefSurveykEY.UPCDescription = _upc.Description
                                        subCategoryDefSurveykEY.BenefitQuantity = _upc.BenefitQuantity
                                        If (_upc.lkPackageTypeID IsNot Nothing) Then
                                            subCategoryDefSurveykEY.PackageTypeName = (From _PT In ConfigurationVM.PackageTypes
                                                                             Where _PT.ID = _upc.lkPackageTypeID).Single.Name
                                        End If

                                        foodSubcategoryNode.SurveySubcategoryDefinitions.Add(subCategoryDefSurveykEY)

                                    End If
                                Next
                            End If


                            ' For inventory type 2, each package type found on a UPC but missing
                            ' from the stored definitions gets an empty definition, so the user
                            ' can enter a quantity for it.
                            If ((foodSubcategoryNode.SelectedInventoryDefinitionType IsNot Nothing) AndAlso (foodSubcategoryNode.SelectedInventoryDefinitionType.ID = 2)) Then

                                Dim AllpackagetyeValueList = upcsList.Where(Function(x) x.lkPackageTypeID IsNot Nothing).ToList()
                                Dim foodSubcategoryNodeDefinitionPackageTypeIDListAll = foodSubcategoryNode.InventorySubcategoryDefinitions.Select(Function(x) x.PackageTypeID).ToList()

                                For Each _upc As UPC In AllpackagetyeValueList
                                    If Not (foodSubcategoryNodeDefinitionPackageTypeIDListAll.Contains(_upc.lkPackageTypeID)) Then
                                        Dim childInventoryAll As New MinimumInventoryFoodSubcategoryTreeNodeDefinition(foodSubcategoryNode.FoodSubcategoryModel, Me)
                                        childInventoryAll.PackageTypeName = (From _PT In ConfigurationVM.PackageTypes
                                                                       Where _PT.ID = _upc.lkPackageTypeID).Single().Name
                                        childInventoryAll.PackageTypeID = _upc.lkPackageTypeID

                                        foodSubcategoryNode.InventorySubcategoryDefinitions.Add(childInventoryAll)
                                    End If
                                Next
                            End If
                            foodSubcategoryNode.IsLoading = False
                        End If

                    End If
                Next
            Next
        Else
            ' With no categories or no stored inventory, the empty tree from above is kept and the
            ' grid is only told to re-read its rows.
            RefreshMinimumInventoryRules()
        End If
        ' The error summary appears when this build or earlier validation left errors, such as a
        ' missing generated UPC code.
        Me.IsValidationErrorSummaryVisible = Not Me.IsValid
    End Sub

    Private Sub InitializeAuditDetails(MinimumInventory As VendorMinimumInventory)
        ' With no stored inventory, the previous AuditDetailsVM object is left in place.
        If (MinimumInventory IsNot Nothing) Then
            AuditDetailsVM = New AuditDetails()
            AuditDetailsVM.CreatedDate = MinimumInventory.CreatedDate
            AuditDetailsVM.CreatedByUser = MinimumInventory.CreatedBy
            AuditDetailsVM.LastModifiedDate = MinimumInventory.LastModifiedDate
            AuditDetailsVM.LastModifiedByUser = MinimumInventory.LastModifiedBy
        End If
    End Sub

    Private Sub OnPrintSurveyCommand(ByVal value As Object)
        Try
            ' ---- format data
            Dim lPeerGroup As New PeerGroup()
            lPeerGroup.ID = m_CurrentPeerGroupID
            ' Single throws when the current group ID is not among PeerGroups, for example 0
            ' before any selection. The catch below then logs the error and posts a warning
            ' instead of printing.
            lPeerGroup.Name = (From _PG In PeerGroups
                               Where _PG.Key = m_CurrentPeerGroupID).Single().Value

            ' ---- create the document
            Dim pdfDocument() As Byte = Worksheets.PrintPriceSurveyDefinition(lPeerGroup)

            ' ---- display pdf
            Dim fs As FileStorage = New FileStorage()
            ' The PDF bytes are written to an isolated-storage file, and that file path is handed
            ' to the print helper.
            Dim isolatedFile As String = fs.ImportBytesToIsolatedStorageFile(pdfDocument, ".pdf")
            RawPrinterHelper.OpenToPrintDocument(isolatedFile)
        Catch ex As Exception
            ExceptionLog.AddEntry("Printing Error", ex)
            PostStatusMessage(StringTable.ConfigurationSettings.ErrorMessages.ErrorDisplayingPDF, StatusMessageTypeEnum.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the survey print, producing the inventory definition worksheet for the loaded
    ''' group instead.
    ''' </summary>
    Private Sub OnPrintInventoryCommand(ByVal value As Object)
        Try
            ' ---- format data
            Dim lPeerGroup As New PeerGroup()
            lPeerGroup.ID = m_CurrentPeerGroupID
            lPeerGroup.Name = (From _PG In PeerGroups
                               Where _PG.Key = m_CurrentPeerGroupID).Single().Value

            ' ---- create the document
            Dim pdfDocument() As Byte = Worksheets.PrintInventorySurveyDefinition(lPeerGroup)

            ' ---- display pdf
            Dim fs As FileStorage = New FileStorage()
            Dim isolatedFile As String = fs.ImportBytesToIsolatedStorageFile(pdfDocument, ".pdf")
            RawPrinterHelper.OpenToPrintDocument(isolatedFile)
        Catch ex As Exception
            ExceptionLog.AddEntry("Printing Error", ex)
            PostStatusMessage(StringTable.ConfigurationSettings.ErrorMessages.ErrorDisplayingPDF, StatusMessageTypeEnum.Warning)
        End Try
    End Sub

    Private Sub OnCopyDefinitionsCommand(ByVal value As Object)
        ' A new popup is created for each request and tied to the loaded group. Removing the
        ' handler before adding it keeps exactly one subscription to the copy event.
        MaintainInventoryCopyPeerGroup = New MaintainInventoryCopyPeerGroup(m_CurrentPeerGroupID)
        RemoveHandler MaintainInventoryCopyPeerGroup.OnProcessCopyDefinitions, AddressOf Me.OnProcessCopyDefinitions
        AddHandler MaintainInventoryCopyPeerGroup.OnProcessCopyDefinitions, AddressOf Me.OnProcessCopyDefinitions
        MaintainInventoryCopyPeerGroup.ShowPopup = True
    End Sub

    ''' <summary>
    ''' Receives the target groups chosen in the popup and runs the copy on a background task while
    ''' the page shows as busy.
    ''' </summary>
    Private Sub OnProcessCopyDefinitions(PeerGrouplist As IList(Of PeerGroup))
        IsPageLoading = True
        StartAsynchronousTasks(New Tuple(Of System.Action(Of Object), Object)(AddressOf ProcessPeerCopyThread, PeerGrouplist))
    End Sub

    ''' <summary>
    ''' Writes the current tree to each target group in turn, posting one status message per group.
    ''' SaveInventoryModel leaves the record ID unset for any group other than the loaded one.
    ''' </summary>
    Private Sub ProcessPeerCopyThread(ByVal _object As Object)
        Dim lPeerGrouplist As IList(Of PeerGroup) = CType(_object, IList(Of PeerGroup))
        For Each lPeerGroup As PeerGroup In lPeerGrouplist
            ' ---- copy new values to database
            SaveInventoryModel(lPeerGroup.ID)

            ' ---- post status message
            PostStatusMessage("Inventory Definitions copied to Peer Group: " & lPeerGroup.Name)
        Next
        IsPageLoading = False
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        ' Leaving the page is done by publishing a navigate-back event. No other state is reset
        ' here.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub OnSave(ByVal value As Object)
        ' The group ID is captured now and passed as the task argument, so the task saves under
        ' the loaded group.
        StartAsynchronousTasks(New Tuple(Of System.Action(Of Object), Object)(AddressOf OnSaveThread, m_CurrentPeerGroupID))
    End Sub

    Private Sub OnSaveThread(ByVal PeerGroupID As Object)
        IsPageLoading = True
        ' ---- copy new values to database
        SaveInventoryModel(CInt(PeerGroupID))

        ' Clearing the dirty flag also refreshes CanSave and IsPeerCopyEnabled through the
        ' PageIsDirty setter.
        PageIsDirty = False
        IsPageLoading = False

        PostStatusMessage(StringTable.PriceSurvey.InformationalMessages.VendorMinimumInventorySaveSuccess)
        ' Reloads from the database so the tree gets the stored IDs and audit stamps. It uses the
        ' selected group, which may differ from the one just saved after a "Yes" on the switch
        ' prompt.
        DoSelectedPeerGroupChanged(Me.m_SelectedPeerGroupID)
    End Sub

    ''' <summary>
    ''' Builds a complete inventory with all its detail rows from the tree and saves it under the
    ''' given group. Only the loaded group reuses the existing inventory ID.
    ''' </summary>
    Private Sub SaveInventoryModel(ByVal PeerGroupID As Object)
        Dim vendorMinimumInventoryModel As New VendorMinimumInventory()
        vendorMinimumInventoryModel.PeerGroupID = CInt(PeerGroupID)
        If (m_VendorMinimumInventoryModel IsNot Nothing AndAlso vendorMinimumInventoryModel.PeerGroupID = m_CurrentPeerGroupID) Then
            ' ---- if vendor minimum inventory exists, set the ID
            vendorMinimumInventoryModel.ID = m_VendorMinimumInventoryModel.ID
        End If

        Dim vendorMinimumInventoryDetail As New List(Of VendorMinimumInventoryDetail)()
        If (Me.MinimumInventoryFoodCategoryTreeNodes IsNot Nothing) Then
            For Each foodCategoryNode As MinimumInventoryFoodCategoryTreeNode In Me.MinimumInventoryFoodCategoryTreeNodes
                ' A category-minimum node with Quantity above zero yields one row filed under the
                ' category's first subcategory, with every survey flag off. One with zero or no
                ' quantity yields no row.
                If (foodCategoryNode.IsCategoryMinimum) Then
                    If (foodCategoryNode.Quantity > 0) Then
                        Dim vendorMinimumInventoryDetailModel As New VendorMinimumInventoryDetail()
                        vendorMinimumInventoryDetailModel.ID = foodCategoryNode.VendorMinimumInventoryId
                        vendorMinimumInventoryDetailModel.FoodSubCategoryID = (From _FC In m_FoodCategoryModels
                                                                               Where _FC.ID = foodCategoryNode.FoodCategoryId
                                                                               Select _FC.FoodSubcategories(0).ID).Single
                        vendorMinimumInventoryDetailModel.IsVariety = foodCategoryNode.IsVariety
                        vendorMinimumInventoryDetailModel.VarietyComment = foodCategoryNode.VarietyComment
                        ' .Value is reached only after Quantity > 0 held above.
                        vendorMinimumInventoryDetailModel.Quantity = foodCategoryNode.Quantity.Value
                        vendorMinimumInventoryDetailModel.IsCategoryMinimum = foodCategoryNode.IsCategoryMinimum
                        vendorMinimumInventoryDetailModel.AvailableonPriceSurvey = False
                        vendorMinimumInventoryDetailModel.RequiredOnPriceSurvey = False
                        vendorMinimumInventoryDetailModel.CalculateNTEByPackageType = False

                        vendorMinimumInventoryDetail.Add(vendorMinimumInventoryDetailModel)
                    End If
                Else
                    For Each foodSubCategoryNode As MinimumInventoryFoodSubcategoryTreeNode In foodCategoryNode.MinimumInventoryFoodSubcategoryTreeNodes
                        If (foodSubCategoryNode.InventorySubcategoryDefinitions IsNot Nothing) Then
                            For Each foodSubcategoryNodeDefinition As MinimumInventoryFoodSubcategoryTreeNodeDefinition In foodSubCategoryNode.InventorySubcategoryDefinitions
                                ' Inventory definitions with no quantity entered are skipped. This
                                ' includes the empty package-type rows added during the tree
                                ' build.
                                If foodSubcategoryNodeDefinition.Quantity IsNot Nothing Then
                                    Dim vendorMinimumInventoryDetailModel As New VendorMinimumInventoryDetail()
                                    vendorMinimumInventoryDetailModel.ID = foodCategoryNode.VendorMinimumInventoryId
                                    vendorMinimumInventoryDetailModel.FoodSubCategoryID = foodSubCategoryNode.FoodSubcategoryId
                                    vendorMinimumInventoryDetailModel.IsVariety = foodSubcategoryNodeDefinition.IsVariety
                                    ' A variety comment is kept only when the variety flag is set.
                                    ' Otherwise it is left at the model's default.
                                    If (vendorMinimumInventoryDetailModel.IsVariety) Then
                                        vendorMinimumInventoryDetailModel.VarietyComment = foodSubcategoryNodeDefinition.VarietyComment
                                    End If
                                    vendorMinimumInventoryDetailModel.Quantity = foodSubcategoryNodeDefinition.Quantity.Value
                                    vendorMinimumInventoryDetailModel.IsCategoryMinimum = False
                                    vendorMinimumInventoryDetailModel.InventoryCtMinimumInventoryDefinitionTypeID = foodSubCategoryNode.InventoryDefinitionType
                                    vendorMinimumInventoryDetailModel.MinimumStockingRequirementlkPackageTypeID = foodSubCategoryNode.MinimumStockingRequirementlkPackageTypeID
                                    vendorMinimumInventoryDetailModel.InventorylkPackageTypeID = foodSubcategoryNodeDefinition.PackageTypeID
                                    vendorMinimumInventoryDetailModel.AvailableonPriceSurvey = False
                                    vendorMinimumInventoryDetailModel.RequiredOnPriceSurvey = False
                                    vendorMinimumInventoryDetailModel.CalculateNTEByPackageType = False
                                    vendorMinimumInventoryDetail.Add(vendorMinimumInventoryDetailModel)
                                End If
                            Next
                        End If
                        If (foodSubCategoryNode.SurveySubcategoryDefinitions IsNot Nothing) Then
                            For Each foodSubcategoryNodeDefinition As MinimumInventoryFoodSubcategoryTreeNodeDefinition In foodSubCategoryNode.SurveySubcategoryDefinitions
                                ' Survey definitions are saved only when offered or required on
                                ' the price survey. The generated fill-in rows with both flags off
                                ' are not stored.
                                If (foodSubcategoryNodeDefinition.AvailableonPriceSurvey Or foodSubcategoryNodeDefinition.RequiredOnPriceSurvey) Then
                                    Dim vendorMinimumInventoryDetailModel As New VendorMinimumInventoryDetail()
                                    vendorMinimumInventoryDetailModel.ID = foodCategoryNode.VendorMinimumInventoryId
                                    vendorMinimumInventoryDetailModel.FoodSubCategoryID = foodSubCategoryNode.FoodSubcategoryId
                                    vendorMinimumInventoryDetailModel.IsVariety = False
                                    vendorMinimumInventoryDetailModel.VarietyComment = Nothing
                                    vendorMinimumInventoryDetailModel.Quantity = 0
                                    vendorMinimumInventoryDetailModel.IsCategoryMinimum = False
                                    vendorMinimumInventoryDetailModel.SurveyCtMinimumInventoryDefinitionTypeID = foodSubCategoryNode.SurveyDefinitionType
                                    vendorMinimumInventoryDetailModel.UPCID = foodSubcategoryNodeDefinition.UPCID
                                    vendorMinimumInventoryDetailModel.AvailableonPriceSurvey = foodSubcategoryNodeDefinition.AvailableonPriceSurvey
                                    vendorMinimumInventoryDetailModel.RequiredOnPriceSurvey = foodSubcategoryNodeDefinition.RequiredOnPriceSurvey
                                    vendorMinimumInventoryDetailModel.CalculateNTEByPackageType = foodSubCategoryNode.IsCalculateNTEByPackageType
                                    vendorMinimumInventoryDetail.Add(vendorMinimumInventoryDetailModel)
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If
        ' The detail list replaces the whole set, so tree items that produced no row above are
        ' absent from the saved inventory.
        vendorMinimumInventoryModel.VendorMinimumInventoryDetails = vendorMinimumInventoryDetail
        vendorMinimumInventoryModel.Save()
    End Sub

    Private Sub RefreshMinimumInventoryRules()
        ' MinimumInventoryRules recomputes on read, so raising its change notification is enough
        ' to refresh the grid.
        RaisePropertyChanged("MinimumInventoryRules")
    End Sub

    Private Sub Validate(propertyName As String)

    End Sub

    Public Overrides ReadOnly Property ValidationErrors() As IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Return MyBase.ValidationErrors
        End Get
    End Property
#End Region

End Class
