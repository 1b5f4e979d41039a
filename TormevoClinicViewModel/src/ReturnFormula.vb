Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Navigation
Imports Tormevo.Common.CustomExtensions
Imports Tormevo.Model
Imports Tormevo.Services.Common
Imports System.Transactions
Imports System.Windows.Xps.Packaging
Imports System.Windows.Documents
Imports System.Windows.Xps
Imports System.Windows
Imports System.Threading
Imports Tormevo.Security
Imports Tormevo.Model.ModelBase

Partial Public Class ReturnFormula
    Inherits ViewModelBase

#Region " Declarations "
    Dim m_IsAddValidationOn As Boolean
    Dim m_IsSaveValidationOn As Boolean
    Private m_FDTS As Date
    Private m_IssuedDate As Date
    Private m_Family As Family
    Private m_SelectedIndividual As Individual
    Private m_VoidFIIDs As List(Of Integer)
    Private m_ReturnInventoryTransaction As InventoryTransaction
    Private m_ReturnedFormula As ReturnedFormula

    Private m_ReplacementCans As Integer
    Private m_PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments
    Private m_SelectedFoodSubCategory As FoodSubCategoryWrapper
    Private m_Quantity As Integer?
    Private m_QuantityOfEBTToExchange As Integer?
    Private m_TotalCansReturned As Integer
    Private m_ReplacedFICans As Decimal
    Private m_TotalRFO As Decimal
    Private m_SelectedFoodSubCategorytoReplace As FoodSubCategoryWrapper
    Private m_ReplacedInventoryCans As Integer
    Private m_ReplacedWarehouseCans As Integer

#End Region 'Declarations

#Region " Adding in from Base Partial Class "
    Private Sub OnThreadedSave()
        Try
            System.Threading.Thread.Sleep(30)

            Dim issuanceOK = True

            m_IsAddValidationOn = False
            m_IsSaveValidationOn = True

            ' The list is reset each save so IDs from an earlier attempt are not voided or
            ' recorded again.
            m_VoidFIIDs = New List(Of Integer)

            'Do a presave validation to show any tab level validation errors  
            CheckPreSaveValidation()

            ' IsValid reflects the validations that CheckPreSaveValidation just ran.
            If IsValid Then
                Me.ShowValidationErrorSummaryPopup = False

                'Mark all pages as clean.
                NavigationManager.ClearAllDirtyPages()

                '20110309 - Added code for creating product and inventory item for Formula Returns.
                If SelectedFoodCategory IsNot Nothing Then  'this will indirectly check for On-Hand.  Only if needed.
                    '20211101-Inventory & Warehouse Clean Up
                    ' Get product for food subcategory.
                    Dim p As Model.Product = FoodIssuance.GetProductbyFoodSubcategoryID(Me.SelectedFoodSubCategory.FoodSubCategory.ID)

                    '20211101-Inventory & Warehouse Clean Up
                    ' We really shouldn't need to call the database every time to get a warehouse,
                    ' we should have it available from the Clinic object itself.
                    Dim returnWarehouse = Warehouse.GetWarehouseByClinicID(Model.Clinic.Current.ID)
                    Dim ii As Model.Item = Nothing

                    If p Is Nothing Then
                        '20211101-Inventory & Warehouse Clean Up
                        ' We have to create a product for the foodsubcategory and ...
                        p = CreateProduct(SelectedFoodSubCategory.FoodSubCategory)

                        ' ... an inventory item for the product at the warehouse.
                        ii = CreateInventoryItem(Me.SelectedFoodSubCategory.FoodSubCategory, p, returnWarehouse.ID)
                        '20211101-Inventory & Warehouse Clean Up
                    Else
                        ' We need to find the inventory item for the food product
                        Dim lii = Model.Item.GetItems(p.ID)

                        ' When a product has several inventory items, the first one receives
                        ' the returned cans.
                        If lii IsNot Nothing AndAlso lii.Count > 0 Then
                            ' If there was an inventory item for this product then return it.
                            ii = lii(0)
                        Else
                            ' There is no inventory item, product, or subcategory for this item.
                            ' Create the product and the inventory item for the requested warehouse.
                            ii = CreateInventoryItem(Me.SelectedFoodSubCategory.FoodSubCategory, p, returnWarehouse.ID)
                        End If
                    End If

                    ' Only a positive Quantity is booked back into stock; a zero or empty
                    ' quantity skips the return transaction.
                    If (Quantity.HasValue) Then
                        If Quantity.Value > 0 Then
                            '20211101-Inventory & Warehouse Clean Up
                            If (ii IsNot Nothing) Then
                                m_ReturnInventoryTransaction = returnWarehouse.FormulaReturn(p.ID, ii.ID, Quantity.Value)

                                ' If the return transaction fails, do not issue benefits.
                                If m_ReturnInventoryTransaction Is Nothing Then
                                    issuanceOK = False
                                End If
                            End If
                        End If
                    End If

                End If

                '20110317 - Voiding FI if doesn't have EBT, otherwise let EBTVoidTransaction do the voiding job
                If issuanceOK Then
                    If Me.IsEBTEnabled Then
                        issuanceOK = VoidAndIssueBenefitsToEBT()
                    Else
                        issuanceOK = VoidAndIssueBenefits()
                    End If
                Else
                    ' Pages were marked clean above, so the page is flagged dirty again to
                    ' keep the unsaved return.
                    Me.PageIsDirty = True
                End If

                '20110328 - Saving the returned formula object
                If issuanceOK Then
                    If m_ReturnedFormula IsNot Nothing Then
                        issuanceOK = SaveRetunedFormulaData()
                    End If
                End If

                If (issuanceOK) Then
                    PostStatusMessage(StringTable.Food.FormulaReturn.InformationalMessages.FormulaReturnSuccess, StatusMessageTypeEnum.Informational)

                Else
                    PostStatusMessage(StringTable.Food.FormulaReturn.InformationalMessages.FormulaReturnFail, StatusMessageTypeEnum.Warning)
                End If

            Else
                Me.ShowValidationErrorSummaryPopup = True
            End If

            ' The banner refresh is published whether or not the save ran. When the family has
            ' no issuance day yet, today's day of month is used.
            If (m_Family.IssuanceDay.HasValue) Then
                '20150224 Publish event to refresh the family's issuance status.  THis occurs if the family was issued, but doesn't have any unissued items.
                EventAggregatorservice.EventService.GetEvent(Of UpdateFamilyBannerFoodIssuanceStatusEvent).Publish(m_Family.IssuanceDay.Value)
            Else
                '20150224 Publish event to refresh the family's issuance status.  THis occurs if the issuance day has not been determined (Pre-Issued scenario)
                EventAggregatorservice.EventService.GetEvent(Of UpdateFamilyBannerFoodIssuanceStatusEvent).Publish(TormevoDate.Today.Day)
            End If

        Finally
            ' This clears the busy flag set in ContinueSave, even after an exception, so
            ' OnSave accepts the next click.
            Me.IsPageLoading = False
        End Try

    End Sub

    '20110316 - added to check quantity is entered or not
    Public Sub OnSave(ByVal value As Object)

        ' A save already running blocks a second one.
        If (IsPageLoading = True) Then : Return : End If
        ' The prompt appears only when a returned subcategory is chosen but both the on-hand
        ' quantity and the EBT exchange quantity are empty or zero.
        If (m_SelectedFoodSubCategory IsNot Nothing AndAlso (Not m_Quantity.HasValue OrElse m_Quantity.Value = 0) _
            AndAlso (Not m_QuantityOfEBTToExchange.HasValue OrElse m_QuantityOfEBTToExchange.Value = 0)) Then
            Dim sPopupMsg As String = StringTable.Food.FormulaReturn.InformationalMessages.ExchangeQuantityMissing.Replace("\n", System.Environment.NewLine)
            Me.ShowMessageBox(sPopupMsg, StringTable.Food.FormulaReturn.InformationalMessages.ExchangeQuantityMissingHeader, MessageBoxButton.YesNo, MessageBoxImage.Question, _
                              AddressOf OnQuantityMissingPromptClosed, False)
        Else
            ContinueSave()
        End If

    End Sub

    Private Sub OnQuantityMissingPromptClosed(ByVal param As MessageBoxButtonPressedEventArgs)

        ' Only Yes continues; No and any other result leave the screen unchanged.
        If (param.Result = MessageBoxResult.Yes) Then
            ContinueSave()
        ElseIf (param.Result = MessageBoxResult.No) Then
            DoNothing(Nothing)
        End If

    End Sub

    Public Sub ContinueSave()
        Me.IsPageLoading = True

        ' The save runs off the UI thread; the busy flag is set first so the guard in OnSave
        ' sees it.
        Dim t As New System.Action(AddressOf OnThreadedSave)
        StartAsynchronousTasks({t})
    End Sub

    Private Function SaveRetunedFormulaData() As Boolean
        ' A result above zero counts as saved; the mid-month record may be Nothing and is then
        ' not written.
        Return ReturnedFormula.AddReturnedFormula(m_ReturnedFormula, CreateMidMonthIssuedFormulaObject()) > 0
    End Function

    Private Function CreateMidMonthIssuedFormulaObject() As MidMonthIssuedFormula

        ' A mid-month record is written only when the system allows mid-month increases, a
        ' replacement formula is chosen and the return counts as a mid-month increase.
        If Not SystemConfiguration.Current.CanIncreaseFormulaMidMonth Then Return Nothing
        If SelectedFoodSubCategorytoReplace Is Nothing Then Return Nothing

        If Not IsRecordedAsMidMonthIncrease() Then Return Nothing

        Dim oMidMonthIssuedFormula As New MidMonthIssuedFormula
        oMidMonthIssuedFormula.FamilyID = m_Family.ID
        oMidMonthIssuedFormula.IndividualID = m_SelectedIndividual.ID

        '20130904h - Changed from m_SelectedFoodSubCategory to m_SelectedFoodSubCategorytoReplace (most recent column name)
        '20130904h - Changed from m_SelectedFoodSubCategory to m_SelectedFoodSubCategorytoReplace (most recent column name)
        oMidMonthIssuedFormula.NewFoodSubcategoryID = m_SelectedFoodSubCategorytoReplace.FoodSubCategory.ID

        oMidMonthIssuedFormula.MidMonthIssueDate = Model.TormevoDate.Today

        '20160825 Added AndAlso SelectedFoodSubCategory IsNot Nothing and simplified code found in If/Else/End.
        If SelectedFoodSubCategory IsNot Nothing Then
            '20130904h - Changed  from SelectedFoodSubCategoryID to SelectedFoodSubCategory.ID (most recent column name)
            oMidMonthIssuedFormula.OriginalFoodSubcategoryID = Me.SelectedFoodSubCategory.FoodSubCategory.ID

            '20160825 The original/new was wrong.  The Updated Formula stores the original in the original
            '                        column (when set) and the new formula in the OldReconstitutedFluidOunce column.
            '                        Since this is a "Mid-Month Increase", the changes need to be swapped and also convert the
            '                        total amount to an integer (this was not an issue before).

            oMidMonthIssuedFormula.IncreasedReconstitutedFluidOunce = Convert.ToInt32(Me.TotalCans * Me.SelectedFoodSubCategory.FoodSubCategory.ReconstitutedFluidOunces(m_FDTS, m_IssuedDate))

        Else
            '20130904h - Changed from SelectedFoodSubCategory.ID to SelectedFoodSubCategorytoReplace.ID (most recent column name)
            '20130904h - Changed from SelectedFoodSubCategory.ID to SelectedFoodSubCategorytoReplace.ID (most recent column name)
            oMidMonthIssuedFormula.OriginalFoodSubcategoryID = Me.SelectedFoodSubCategorytoReplace.FoodSubCategory.ID

            oMidMonthIssuedFormula.IncreasedReconstitutedFluidOunce = Convert.ToInt32(m_TotalRFO)
        End If

        Return oMidMonthIssuedFormula
    End Function

    Private Function VoidAndIssueBenefitsToEBT() As Boolean
        Dim issuanceOK As Boolean
        Dim FoodIssuances As FoodIssuanceAggregation = Nothing
        Dim eTotalRFO As Decimal = 0

        ' When no cans were returned or replaced, nothing is issued or voided and the function
        ' returns False, so the save reports failure.
        If (m_ReplacementCans > 0 OrElse m_TotalCansReturned > 0) OrElse Me.TotalReplacedCans > Decimal.Zero Then

            If m_QuantityOfEBTToExchange.HasValue Then
                'Calculate eTotalRFO depends on the exchange quantity 
                If Me.SelectedFoodSubCategory IsNot Nothing AndAlso Me.SelectedFoodSubCategory.FoodSubCategory IsNot Nothing Then
                    ' RFO is rated for today and multiplied by the exchange count. For
                    ' example, 4 cans at 13 RFO each give 52; with no exchange quantity it
                    ' stays 0.
                    eTotalRFO += (SelectedFoodSubCategory.FoodSubCategory.ReconstitutedFluidOunces(TormevoDate.Today, TormevoDateTime.Now) * m_QuantityOfEBTToExchange.Value)
                End If
            End If

            'Old food subcategory
            If Me.SelectedFoodSubCategory IsNot Nothing AndAlso Me.SelectedFoodSubCategory.FoodSubCategory IsNot Nothing Then
                ' The current formula falls back to the replacement subcategory when no
                ' returned subcategory is set. In that case eTotalRFO is 0, because it is only
                ' computed from SelectedFoodSubCategory.
                FoodIssuances = New FoodIssuanceAggregation(Me.SelectedFoodSubCategory.FoodSubCategory, eTotalRFO)
            ElseIf Me.SelectedFoodSubCategorytoReplace IsNot Nothing AndAlso Me.SelectedFoodSubCategorytoReplace.FoodSubCategory IsNot Nothing Then
                FoodIssuances = New FoodIssuanceAggregation(Me.SelectedFoodSubCategorytoReplace.FoodSubCategory, eTotalRFO)
            End If

            'New food subcategory
            'No need to check m_ReplacementCans greater than zero because when selecting new food subcategory has been met. So when speicifying new food subcategory, ReplacedFICans holds replacement quantities
            'Check need to see if ReplaceFICans is zero because on commiting, user required to confirm the qauntity bfore hitting on save.  
            'Use ReplaceFICans, due to possibly reduction in qauntity of new food subcategotory
            '20160824--------------------------------------------------------
            If (Me.ReplacedFICans = Decimal.Zero) Then
                If (Me.ShowTotalCans) Then
                    Me.ReplacedFICans = Me.TotalCans - Me.ReplacedInventoryCans - Me.ReplacedWarehouseCans
                Else
                    '20160824--------------------------------------------------------------------------------------------------
                    Me.ReplacedFICans = Me.TotalReplacedCans - Me.ReplacedInventoryCans - Me.ReplacedWarehouseCans
                End If
            Else
                'There is no Else
            End If

            ' SelectedFoodSubCategorytoReplace must be set here, because it is dereferenced
            ' without a check.
            Dim FamilyTotalRFO = Me.ReplacedFICans * Me.SelectedFoodSubCategorytoReplace.FoodSubCategory.ReconstitutedFluidOunces(TormevoDate.Today, TormevoDateTime.Now)

            Dim NewFoodIssuances = New FoodIssuanceAggregation(Me.SelectedFoodSubCategorytoReplace.FoodSubCategory, FamilyTotalRFO)

            Dim FoodIssuancesofSelectedFoodsubCategories As New List(Of FoodIssuanceAggregation)
            Dim dIssueFI As FoodInstrument

            'Calculate FoodInstrumentIssuanceData

            If Me.ReplacedFICans > Decimal.Zero Then    '> 0 then Issue FI using FamilyTotalRFO

                Dim fpd = New FoodPrescriptionDetail
                fpd.FoodSubcategory = Me.SelectedFoodSubCategorytoReplace.FoodSubCategory
                fpd.Quantity = FamilyTotalRFO

                FoodIssuance.AddFormulaToFamilyIssuanceAggregations(FoodIssuancesofSelectedFoodsubCategories, _
                                                                    TormevoDate.Today, _
                                                                    TormevoDateTime.Now, _
                                                                    fpd, _
                                                                    False, _
                                                                    Decimal.One)

            End If

            'Determine the food instrument for current period
            dIssueFI = DetermineFoodInstrumentForCurrentPeriod(False)

            Me.PrepareFamilyFoodInstruments = New PrepareFamilyFoodInstruments(m_Family, _
                                                                               m_SelectedIndividual.ID, _
                                                                               dIssueFI, _
                                                                               FoodIssuancesofSelectedFoodsubCategories)

            m_PrepareFamilyFoodInstruments.NavigateForwardToFarmersMarket = False
            m_PrepareFamilyFoodInstruments.FormulaReturnIssuance = True
            m_PrepareFamilyFoodInstruments.PromptForSignature = True
            m_PrepareFamilyFoodInstruments.FormulaWizards.Add(Me.SelectedFormulaWizard)

            m_PrepareFamilyFoodInstruments.CurrentFormula = FoodIssuances
            m_PrepareFamilyFoodInstruments.NewFormula = NewFoodIssuances
            ' When the clinic has no EBT the new formula carries no quantity.
            If Not Model.Clinic.Current.IsEBTEnabled Then
                NewFoodIssuances.Quantity = 0
            End If


            issuanceOK = m_PrepareFamilyFoodInstruments.IssueFoodInstruments()

            If issuanceOK Then

                ' Returned checks are voided only after IssueFoodInstruments succeeds and only
                ' when at least one check was listed.
                If Me.ReturnedChecksList.Count > 0 Then
                    m_VoidFIIDs = ReturnedChecksList.Select(Function(_Item) _Item.FoodInstrument.ID).ToList()

                    ' The void is recorded under clinic ID 1 when online, otherwise under the
                    ' disconnected server's ID.
                    Dim iClinicID = If(Tormevo.ProxyService.DisconnectedParameters.Online, 1, Tormevo.ProxyService.DisconnectedParameters.DisconnectedServerID)
                    '20170322 Added void reason, date, and time
                    FoodIssuance.VoidSelectedFoodInstruments(iClinicID, m_VoidFIIDs, VoidReasonType.FormulaReturn, Model.TormevoDate.Today)
                End If

            End If

            '20110328 Saving the Issued Formula
            RetainIssuanceDetails()

        End If

        Return issuanceOK

    End Function

    Private Function VoidAndIssueBenefits() As Boolean
        Dim issuanceOK As Boolean
        Dim newFI As FoodInstrument

        newFI = DetermineFoodInstrumentForCurrentPeriod(False)

        ' Without a food instrument for the current period nothing is issued or voided and the
        ' save fails.
        If newFI IsNot Nothing Then

            Dim FoodIssuancesofSelectedFoodsubCategories As New List(Of FoodIssuanceAggregation)

            '20160824-----------------------------------------------------------
            'No need to check m_ReplacementCans greater than zero because when selecting new food subcategory has been met. So when speicifying new food subcategory, ReplacedFICans holds replacement quantities
            'Check need to see if ReplaceFICans is zero because on commiting, user required to confirm the qauntity bfore hitting on save.  
            'Use ReplaceFICans, due to possibly reduction in qauntity of new food subcategotory
            If (Me.ReplacedFICans = 0) Then
                If (Me.ShowTotalCans) Then
                    Me.ReplacedFICans = Me.TotalCans - Me.ReplacedInventoryCans - Me.ReplacedWarehouseCans
                Else
                    Me.ReplacedFICans = Me.TotalReplacedCans - Me.ReplacedInventoryCans - Me.ReplacedWarehouseCans
                End If
            Else
                'There is no Else
            End If

            'Calculate FoodInstrumentIssuanceData

            '20160824----------------------------------------
            Dim rfo_conversion_factor As Decimal = Decimal.One

            If Me.m_ReplacedFICans > Decimal.Zero Then    '> 0 then Issue FI using FamilyTotalRFO
                Dim FamilyTotalRFO = Me.m_ReplacedFICans * Me.SelectedFoodSubCategorytoReplace.FoodSubCategory.ReconstitutedFluidOunces(TormevoDate.Today, TormevoDateTime.Now)

                Dim fpd = New FoodPrescriptionDetail
                fpd.FoodSubcategory = Me.SelectedFoodSubCategorytoReplace.FoodSubCategory
                fpd.Quantity = FamilyTotalRFO

                FoodIssuance.AddFormulaToFamilyIssuanceAggregations(FoodIssuancesofSelectedFoodsubCategories, _
                                                                    TormevoDate.Today, _
                                                                    TormevoDateTime.Now, _
                                                                    fpd, _
                                                                    False, _
                                                                    rfo_conversion_factor)
            End If


            Me.PrepareFamilyFoodInstruments = New PrepareFamilyFoodInstruments(m_Family, _
                                                                               m_SelectedIndividual.ID, _
                                                                               newFI, _
                                                                               FoodIssuancesofSelectedFoodsubCategories)

            m_PrepareFamilyFoodInstruments.NavigateForwardToFarmersMarket = False
            m_PrepareFamilyFoodInstruments.FormulaReturnIssuance = True
            m_PrepareFamilyFoodInstruments.PromptForSignature = True
            m_PrepareFamilyFoodInstruments.FormulaWizards.Add(Me.SelectedFormulaWizard)

            issuanceOK = m_PrepareFamilyFoodInstruments.IssueFoodInstruments()

            m_VoidFIIDs = ReturnedChecksList.Select(Function(_Item) _Item.FoodInstrument.ID).ToList()

            '20110328 Saving the Issued Formula
            RetainIssuanceDetails()

            Dim iClinicID = If(Tormevo.ProxyService.DisconnectedParameters.Online, 1, Tormevo.ProxyService.DisconnectedParameters.DisconnectedServerID)
            '20170322 Added void reason, date, and time
            FoodIssuance.VoidSelectedFoodInstruments(iClinicID, m_VoidFIIDs, VoidReasonType.FormulaReturn, Model.TormevoDate.Today)

        Else
            issuanceOK = False
        End If

        Return issuanceOK

    End Function

    Private Sub RetainIssuanceDetails()
        If Me.SelectedFoodSubCategory IsNot Nothing OrElse Me.SelectedFoodSubCategorytoReplace IsNot Nothing Then
            m_ReturnedFormula = New ReturnedFormula()
            ' A foster child's return is recorded without the family ID.
            If m_SelectedIndividual.IsFosterChild = False Then
                m_ReturnedFormula.FamilyID = m_Family.ID
            End If
            m_ReturnedFormula.IndividualID = m_SelectedIndividual.ID

            ' For an add or increase the record points at the replacement formula; otherwise
            ' it points at the returned formula.
            If ((IsAddFormula Or IsIncreaseFormula)) Then
                m_ReturnedFormula.FoodSubcategoryID = m_SelectedFoodSubCategorytoReplace.FoodSubCategory.ID
            Else
                m_ReturnedFormula.FoodSubcategoryID = Me.SelectedFoodSubCategory.FoodSubCategory.ID
            End If


            '20110303 Retaining Inventory Transaction
            If Me.m_PrepareFamilyFoodInstruments.InventoryTransactionIDsIssuedOnFormulaReturn IsNot Nothing AndAlso Me.m_PrepareFamilyFoodInstruments.InventoryTransactionIDsIssuedOnFormulaReturn.Count > 0 Then
                ' Only the first inventory transaction issued during the return is kept.
                m_ReturnedFormula.IssuedInventoryTransactionID = Me.m_PrepareFamilyFoodInstruments.InventoryTransactionIDsIssuedOnFormulaReturn(0)
            End If

            If m_ReturnInventoryTransaction IsNot Nothing Then
                m_ReturnedFormula.ReturnedInventoryTransactionID = Me.m_ReturnInventoryTransaction.ID
            End If

            '20110317 Retaining EBT Void Transaction ID
            If Me.m_PrepareFamilyFoodInstruments.FormulaReturnEBTVoidTransactionID <> 0 Then
                m_ReturnedFormula.EBTVoidTransactionID = Me.m_PrepareFamilyFoodInstruments.FormulaReturnEBTVoidTransactionID
            End If


            '20110309 - Retaining Issued FI IDs
            If Me.m_PrepareFamilyFoodInstruments IsNot Nothing Then
                If Me.m_PrepareFamilyFoodInstruments.FIsIssuedOnReturnFormulas IsNot Nothing Then
                    For Each FoodInstrument In m_PrepareFamilyFoodInstruments.FIsIssuedOnReturnFormulas
                        m_ReturnedFormula.ReturnedFormulaIssuedFoodInstruments.Add(New ReturnedFormulaIssuedFoodInstrument() With {.FoodInstrumentID = FoodInstrument.ID})
                    Next
                End If
            End If

            '20110726 - Retaining Void FI IDs
            If m_VoidFIIDs IsNot Nothing Then
                ' Only the IDs held in m_VoidFIIDs at this moment are recorded.
                For Each VoidFoodInstrumentID In m_VoidFIIDs
                    m_ReturnedFormula.ReturnedFormulaVoidFoodInstruments.Add(New ReturnedFormulaVoidFoodInstrument() With {.FoodInstrumentID = VoidFoodInstrumentID})
                Next

            End If
        End If

    End Sub

    Private Sub SignLaterButtonClicked()

        ClearScreen()

    End Sub

    Public Overrides Sub CheckPreSaveValidation()

        ' Errors are cleared first, then only fields not yet validated are checked, so earlier
        ' results still count toward IsValid.
        Me.ClearAllValidationErrors()

        If (Not Me.HasBeenValidated("TotalCansReturned")) Then Me.Validate("TotalCansReturned")
        If (Not Me.HasBeenValidated("SelectedFoodCategory")) Then Me.Validate("SelectedFoodCategory")
        If (Not Me.HasBeenValidated("SelectedFoodSubCategory")) Then Me.Validate("SelectedFoodSubCategory")
        If (Not Me.HasBeenValidated("SelectedFoodCategorytoReplace")) Then Me.Validate("SelectedFoodCategorytoReplace")
        If (Not Me.HasBeenValidated("SelectedFoodSubCategorytoReplace")) Then Me.Validate("SelectedFoodSubCategorytoReplace")
        If (Not Me.HasBeenValidated("QuantityOfEBTToExchange")) Then Me.Validate("QuantityOfEBTToExchange")

    End Sub

    Private Sub OnFormulaWizardRequest(ByVal NavigateTo As Object)

        SelectedFormulaWizard.ShowPopup = True

    End Sub

    Private Sub OnFormulaWizardComplete(ByVal param As Object)

        If SelectedFormulaWizard IsNot Nothing Then
            If SelectedFormulaWizard.Result = FormulaWizard.PopupResultEnum.Ok Then
                ' - Always compare formula wizard request with total replacement cans because
                ' - review page will return all inventory or the available quantity and more months
                ' - for warehouse formulas
                ' - using active month selections will not always capture this, can error on more cans/formula having been
                ' - returned than are entered on the Review page for previous formula return months
                ReplacedInventoryCans = SelectedFormulaWizard.LocalInventoryIssuance.ProductInventories(0).Requested


                If SelectedFormulaWizard.FormulaWarehouseIssuance IsNot Nothing AndAlso _
                    SelectedFormulaWizard.FormulaWarehouseIssuance.Formulas IsNot Nothing AndAlso _
                    SelectedFormulaWizard.FormulaWarehouseIssuance.Formulas.Count <> 0 Then
                    ReplacedWarehouseCans = SelectedFormulaWizard.FormulaWarehouseIssuance.Formulas(0).MonthlyFormulaSelections(0).Requested
                End If

                ' Cans not covered by inventory or warehouse go on food instruments. For
                ' example, 12 replacement cans with 4 from inventory and 3 from the warehouse
                ' leave 5.
                Me.ReplacedFICans = m_ReplacementCans - m_ReplacedInventoryCans - m_ReplacedWarehouseCans
            Else
                ' On cancel every requested quantity is zeroed so the review screen shows no
                ' stale inventory or warehouse amounts.
                For Each pi In SelectedFormulaWizard.LocalInventoryIssuance.ProductInventories
                    pi.Requested = 0
                Next

                '20160824 Formula Wizard was leaving the issuance cleared but the warehouse still had a qty on the review screen----------------------
                If SelectedFormulaWizard.FormulaWarehouseIssuance IsNot Nothing AndAlso _
                    SelectedFormulaWizard.FormulaWarehouseIssuance.Formulas IsNot Nothing AndAlso _
                    SelectedFormulaWizard.FormulaWarehouseIssuance.Formulas.Count <> 0 Then

                    For Each WFI In SelectedFormulaWizard.FormulaWarehouseIssuance.Formulas
                        For Each SelectionByMonth In WFI.MonthlyFormulaSelections
                            SelectionByMonth.Requested = 0
                        Next
                    Next
                End If
                '-----------------------------------------------------------------------------------------------------------------------------------
            End If

        End If

    End Sub

    Private Sub InitializeFormulaWizard()
        Dim replacementWizard As FormulaWizard = Nothing

        If SelectedFoodSubCategorytoReplace IsNot Nothing Then
            Dim dIssueFI As FoodInstrument = DetermineFoodInstrumentForCurrentPeriod(False)

            'Calculate FoodInstrumentIssuanceData
            Dim FamilyTotalRFO = m_ReplacementCans * Me.SelectedFoodSubCategorytoReplace.FoodSubCategory.ReconstitutedFluidOunces(TormevoDate.Today, TormevoDateTime.Now)

            Dim FoodIssuancesNewHelper = New List(Of FoodIssuanceAggregation)

            ' Special and WEMF formulas always get a wizard entry; other formulas only when
            ' the clinic inventory stocks the subcategory.
            Dim isSpecialNondietetic As Boolean = Me.SelectedFoodSubCategorytoReplace.FoodSubCategory.IsInfantSpecialFormula() Or Me.SelectedFoodSubCategorytoReplace.FoodSubCategory.IsWEMF()

            If isSpecialNondietetic Then
                FoodIssuancesNewHelper.Add(New FoodIssuanceAggregation(Me.SelectedFoodSubCategorytoReplace.FoodSubCategory, FamilyTotalRFO))
            Else
                ' - look to see if item is in existing inventory
                If Me.ClinicInventoryWarehouse IsNot Nothing Then
                    If Me.ClinicInventoryWarehouse.IsFoodSubcategoryInInventory(Me.SelectedFoodSubCategorytoReplace.FoodSubCategory.ID) Then
                        FoodIssuancesNewHelper.Add(New FoodIssuanceAggregation(Me.SelectedFoodSubCategorytoReplace.FoodSubCategory, FamilyTotalRFO))
                    End If
                End If
            End If

            If FoodIssuancesNewHelper.Count <> 0 Then
                '20170405 Facilitator Reported that the patient does not need 16 items for the inventory, just shows a black box.  The QuantityString was wrong.


                Dim prescribedFormulas = New List(Of Tuple(Of tormevo.model.FoodSubcategory, Integer))()
                For Each fH In FoodIssuancesNewHelper
                    '20170405 Facilitator Reported that the patient does not need 16 items for the inventory, just shows a black box.  The QuantityString was wrong.
                    'Item1.QuantityString will return the converted RFO Units which is wrong to put into the inventory system instead it befered to put converted units for certain category.   
                    prescribedFormulas.Add(New Tuple(Of FoodSubcategory, Integer)(fH.FoodSubCategory, fH.FoodSubCategory.GetQuantityStringbyCategoryCode(Convert.ToInt32(fH.Quantity), Model.TormevoDate.Today, Model.TormevoDateTime.Now)))
                Next

                Dim strLastMonth As String = String.Empty
                If dIssueFI IsNot Nothing Then
                    ' LastUseDate must have a value when a food instrument is found.
                    Dim pmMonth As ParticipationMonth = ParticipationMonth.GetParticipationMonth(dIssueFI.LastUseDate.Value)
                    ' The label is the abbreviated month name of the participation month's
                    ' start, formatted with the current culture.
                    strLastMonth = pmMonth.StartDate.ToString("MMM")
                End If

                Dim MonthSelectionHelper = New List(Of FormulaWizardHelper)
                ' The helper list has three month slots; only the first is filled.
                MonthSelectionHelper.Add(New FormulaWizardHelper(strLastMonth, True, prescribedFormulas, True))
                MonthSelectionHelper.Add(Nothing)
                MonthSelectionHelper.Add(Nothing)

                replacementWizard = New FormulaWizard(Me.m_Family, MonthSelectionHelper, Me.MessageBoxVM, True)
            End If

        End If

        ' Without a replacement formula, or without stock for a non-special one, the wizard is
        ' Nothing. The replaced counts always return to zero so the save derives
        ' ReplacedFICans from the remainder.
        Me.SelectedFormulaWizard = replacementWizard
        Me.ReplacedInventoryCans = 0
        Me.ReplacedWarehouseCans = 0
        Me.ReplacedFICans = 0

    End Sub

    Private Sub DisplayFormulaWizardWhenFormulaIsOnHand()
        ' The popup opens only when replacement cans are requested and at least one product is
        ' on hand.
        If m_ReplacementCans > 0 Then
            If SelectedFormulaWizard IsNot Nothing AndAlso SelectedFormulaWizard.LocalInventoryIssuance IsNot Nothing AndAlso SelectedFormulaWizard.LocalInventoryIssuance.ProductInventories IsNot Nothing Then
                For Each productInventory In SelectedFormulaWizard.LocalInventoryIssuance.ProductInventories
                    If productInventory.OnHand > 0 Then
                        SelectedFormulaWizard.ShowPopup = True
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

#End Region

        Public Property IsEBTEnabled As Boolean

    Public Property SelectedFoodSubCategory As FoodSubCategoryWrapper
        Get
            Return m_SelectedFoodSubCategory
        End Get
        Set(value As FoodSubCategoryWrapper)
            m_SelectedFoodSubCategory = value
            RaisePropertyChanged("SelectedFoodSubCategory")
        End Set
    End Property

        Public Property TotalCans As Decimal

    Public Property SelectedFoodSubCategorytoReplace As FoodSubCategoryWrapper
        Get
            Return m_SelectedFoodSubCategorytoReplace
        End Get
        Set(value As FoodSubCategoryWrapper)
            m_SelectedFoodSubCategorytoReplace = value
            RaisePropertyChanged("SelectedFoodSubCategorytoReplace")
        End Set
    End Property

        Public Property TotalReplacedCans As Decimal

    Public Property ReplacedFICans As Decimal
        Get
            Return m_ReplacedFICans
        End Get
        Set(value As Decimal)
            m_ReplacedFICans = value
            RaisePropertyChanged("ReplacedFICans")
        End Set
    End Property

        Public Property ShowTotalCans As Boolean

    Public Property ReplacedInventoryCans As Integer
        Get
            Return m_ReplacedInventoryCans
        End Get
        Set(value As Integer)
            m_ReplacedInventoryCans = value
            RaisePropertyChanged("ReplacedInventoryCans")
        End Set
    End Property

    Public Property ReplacedWarehouseCans As Integer
        Get
            Return m_ReplacedWarehouseCans
        End Get
        Set(value As Integer)
            m_ReplacedWarehouseCans = value
            RaisePropertyChanged("ReplacedWarehouseCans")
        End Set
    End Property

    Public Property PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments
        Get
            Return m_PrepareFamilyFoodInstruments
        End Get
        Set(value As PrepareFamilyFoodInstruments)
            m_PrepareFamilyFoodInstruments = value
            RaisePropertyChanged("PrepareFamilyFoodInstruments")
        End Set
    End Property

        Public Property SelectedFormulaWizard As FormulaWizard

        Public Property ReturnedChecksList As New List(Of ReturnedCheck)

        Public Property ClinicInventoryWarehouse As Warehouse

#Region " Return entries "

    Private m_SelectedFoodCategory As FoodCategory
    Private m_SelectedFoodCategorytoReplace As FoodCategory

    ''' <summary>The number of cans returned to the clinic's stock.</summary>
    Public Property Quantity As Integer?
        Get
            Return m_Quantity
        End Get
        Set(value As Integer?)
            m_Quantity = value
            RaisePropertyChanged("Quantity")
        End Set
    End Property

    ''' <summary>The number of returned cans exchanged on the family's EBT benefits.</summary>
    Public Property QuantityOfEBTToExchange As Integer?
        Get
            Return m_QuantityOfEBTToExchange
        End Get
        Set(value As Integer?)
            m_QuantityOfEBTToExchange = value
            Validate("QuantityOfEBTToExchange")
            RaisePropertyChanged("QuantityOfEBTToExchange")
        End Set
    End Property

    Public Property TotalCansReturned As Integer
        Get
            Return m_TotalCansReturned
        End Get
        Set(value As Integer)
            m_TotalCansReturned = value
            Validate("TotalCansReturned")
            RaisePropertyChanged("TotalCansReturned")
        End Set
    End Property

    ''' <summary>The food category of the formula returned.</summary>
    Public Property SelectedFoodCategory As FoodCategory
        Get
            Return m_SelectedFoodCategory
        End Get
        Set(value As FoodCategory)
            m_SelectedFoodCategory = value
            Validate("SelectedFoodCategory")
            RaisePropertyChanged("SelectedFoodCategory")
        End Set
    End Property

    ''' <summary>The food category of the formula given in its place.</summary>
    Public Property SelectedFoodCategorytoReplace As FoodCategory
        Get
            Return m_SelectedFoodCategorytoReplace
        End Get
        Set(value As FoodCategory)
            m_SelectedFoodCategorytoReplace = value
            Validate("SelectedFoodCategorytoReplace")
            RaisePropertyChanged("SelectedFoodCategorytoReplace")
        End Set
    End Property

    ''' <summary>Formula is only added: none is returned, a replacement formula is given.</summary>
    Private ReadOnly Property IsAddFormula As Boolean
        Get
            Return SelectedFoodSubCategory Is Nothing AndAlso SelectedFoodSubCategorytoReplace IsNot Nothing
        End Get
    End Property

    ''' <summary>The same formula is given again in a larger amount than returned.</summary>
    Private ReadOnly Property IsIncreaseFormula As Boolean
        Get
            Return SelectedFoodSubCategory IsNot Nothing AndAlso SelectedFoodSubCategorytoReplace IsNot Nothing AndAlso
                SelectedFoodSubCategory.FoodSubCategory IsNot Nothing AndAlso SelectedFoodSubCategorytoReplace.FoodSubCategory IsNot Nothing AndAlso
                SelectedFoodSubCategory.FoodSubCategory.ID = SelectedFoodSubCategorytoReplace.FoodSubCategory.ID AndAlso
                TotalReplacedCans > TotalCansReturned
        End Get
    End Property

    ''' <summary>The return gives the family more formula this month: an added or an increased formula.</summary>
    Private Function IsRecordedAsMidMonthIncrease() As Boolean
        Return IsAddFormula OrElse IsIncreaseFormula
    End Function

    ''' <summary>Answering No to the missing-quantity prompt leaves the return as entered.</summary>
    Private Sub DoNothing(ByVal param As Object)
        IsPageLoading = False
    End Sub

    ''' <summary>Clears the entries so another return can be made.</summary>
    Private Sub ClearScreen()
        m_SelectedFoodCategory = Nothing
        m_SelectedFoodCategorytoReplace = Nothing
        m_SelectedFoodSubCategory = Nothing
        m_SelectedFoodSubCategorytoReplace = Nothing
        m_Quantity = Nothing
        m_QuantityOfEBTToExchange = Nothing
        m_TotalCansReturned = 0
        m_ReplacedFICans = 0
        m_ReplacedInventoryCans = 0
        m_ReplacedWarehouseCans = 0
        ReturnedChecksList = New List(Of ReturnedCheck)
        m_ReturnedFormula = Nothing
        ClearAllValidationErrors()
        PageIsDirty = False
        RaisePropertyChanged("SelectedFoodCategory", "SelectedFoodCategorytoReplace", "SelectedFoodSubCategory", "SelectedFoodSubCategorytoReplace",
                             "Quantity", "QuantityOfEBTToExchange", "TotalCansReturned", "ReplacedFICans", "ReplacedInventoryCans", "ReplacedWarehouseCans", "ReturnedChecksList")
    End Sub

    ''' <summary>
    ''' The family's food instrument of the current issuance month (from the family's issuance day;
    ''' the 1st when it has none). When it has none: a new, unsaved one for that month when
    ''' CreateWhenNone, else Nothing.
    ''' </summary>
    Private Function DetermineFoodInstrumentForCurrentPeriod(ByVal CreateWhenNone As Boolean) As FoodInstrument
        Dim issuanceFrom As Date, issuanceTo As Date
        Dim issuanceDay As New FamilyIssuanceDay(m_Family.IssuanceDay.GetValueOrDefault(1))
        issuanceDay.DetermineCurrentMonthIssuanceDays(issuanceFrom, issuanceTo)
        Dim current As FoodInstrument = DataServicesFactory.GetFoodDataService().GetMostRecentFIbyFamilyID(m_Family.ID, issuanceFrom, issuanceTo)
        If current Is Nothing AndAlso CreateWhenNone Then
            current = New FoodInstrument With {.FamilyID = m_Family.ID, .FirstUseDate = issuanceFrom, .LastUseDate = issuanceTo, .ClinicID = Model.Clinic.Current.ID}
        End If
        Return current
    End Function

    ''' <summary>A product for the formula (food subcategory), saved, so returned cans can be stocked.</summary>
    Private Function CreateProduct(ByVal FoodSubcategory As FoodSubcategory) As Model.Product
        Dim product As New Model.Product With {.Name = FoodSubcategory.Description, .Active = True, .FoodSubcategoryID = FoodSubcategory.ID}
        product.Save()
        Return product
    End Function

    ''' <summary>An inventory item of the formula's product, saved, for the returned cans stocked at that warehouse.</summary>
    Private Function CreateInventoryItem(ByVal FoodSubcategory As FoodSubcategory, ByVal Product As Model.Product, ByVal WarehouseID As Integer) As Model.Item
        Dim item As New Model.Item With {.Name = FoodSubcategory.Description, .ProductID = Product.ID, .Product = Product}
        item.Save()
        Return item
    End Function

    ''' <summary>
    ''' Checks one entry: some formula is returned or given, the subcategory of a chosen category
    ''' is chosen, and no count is negative.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)
        Select Case propertyName
            Case "TotalCansReturned"
                If m_TotalCansReturned < 0 Then AddValidationError(propertyName, "The cans returned can't be fewer than zero", MessageType.Erratum)
            Case "QuantityOfEBTToExchange"
                If m_QuantityOfEBTToExchange.HasValue AndAlso m_QuantityOfEBTToExchange.Value < 0 Then AddValidationError(propertyName, "The cans exchanged can't be fewer than zero", MessageType.Erratum)
            Case "SelectedFoodCategory"
                If m_SelectedFoodCategory Is Nothing AndAlso m_SelectedFoodCategorytoReplace Is Nothing Then AddValidationError(propertyName, "Select the formula returned or the formula given in its place", MessageType.Erratum)
            Case "SelectedFoodSubCategory"
                If m_SelectedFoodCategory IsNot Nothing AndAlso m_SelectedFoodSubCategory Is Nothing Then AddValidationError(propertyName, "Select the formula returned", MessageType.Erratum)
            Case "SelectedFoodCategorytoReplace"
                If m_SelectedFoodSubCategorytoReplace IsNot Nothing AndAlso m_SelectedFoodCategorytoReplace Is Nothing Then AddValidationError(propertyName, "Select the category of the formula given", MessageType.Erratum)
            Case "SelectedFoodSubCategorytoReplace"
                If m_SelectedFoodCategorytoReplace IsNot Nothing AndAlso m_SelectedFoodSubCategorytoReplace Is Nothing Then AddValidationError(propertyName, "Select the formula given in its place", MessageType.Erratum)
        End Select
    End Sub

#End Region

End Class
