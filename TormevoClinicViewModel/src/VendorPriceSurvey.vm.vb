Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.Logging
Imports Tormevo.Model
Imports Tormevo.Model.ValidationExceptions

Partial Public Class VendorPriceSurvey
    Inherits AttachedViewModel(Of PriceSurveyVM)
#Region "Properties"
    Private Property IsFoodBasketAnalysisVisible As Boolean
    Private Property FoodBasketAnalysisID As Integer?

#Region "Public Properties"
    Private m_PriceSurveyCascadePopup As PriceSurveyCascade
    Public Property PriceSurveyCascadePopup() As PriceSurveyCascade
        Get
            Return m_PriceSurveyCascadePopup
        End Get
        Set(value As PriceSurveyCascade)
            m_PriceSurveyCascadePopup = value
            RaisePropertyChanged("PriceSurveyCascadePopup")
        End Set
    End Property

    Private m_AuditDetailsVM As AuditDetails
    Public ReadOnly Property AuditDetailsVM() As AuditDetails
        Get
            ' The audit values are copied once on first read. Later changes to the dates or users
            ' on AssociatedObject are not reflected here.
            If m_AuditDetailsVM Is Nothing Then
                m_AuditDetailsVM = New AuditDetails()
                m_AuditDetailsVM.CreatedDate = AssociatedObject.CreatedDate
                m_AuditDetailsVM.CreatedByUser = AssociatedObject.CreatedBy
                m_AuditDetailsVM.LastModifiedDate = AssociatedObject.LastModifiedDate
                m_AuditDetailsVM.LastModifiedByUser = AssociatedObject.LastModifiedBy
            End If
            Return m_AuditDetailsVM
        End Get
    End Property

    Private m_MonitoringVisitDocumentPrintVM As MonitoringVisitDocumentPrint
    Public Property MonitoringVisitDocumentPrintVM() As MonitoringVisitDocumentPrint
        Get
            Return m_MonitoringVisitDocumentPrintVM
        End Get
        Set(value As MonitoringVisitDocumentPrint)
            m_MonitoringVisitDocumentPrintVM = value
            RaisePropertyChanged("MonitoringVisitDocumentPrintVM")
        End Set
    End Property

    Public ReadOnly Property IsFoodCategoryDropdownsVisible As Boolean
        Get
            Return PageIsEnabled AndAlso AssociatedObject.CanManuallyAddUPC
        End Get
    End Property

    Private m_NotifyVendor As Boolean
    Public Property NotifyVendor() As Boolean
        Get
            Return m_NotifyVendor
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_NotifyVendor, value) Then
                m_NotifyVendor = value
                RaisePropertyChanged("NotifyVendor")
            End If
        End Set
    End Property

    Private m_ScanningDialogsVM As ScanningDialogsControlVM
    Public ReadOnly Property ScanningDialogsVM() As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    Private m_FoodCategories As List(Of FoodCategoryVM)
    Public Property FoodCategories() As List(Of FoodCategoryVM)
        Get
            Return m_FoodCategories
        End Get
        Set(ByVal value As List(Of FoodCategoryVM))
            If Not Object.Equals(m_FoodCategories, value) Then
                m_FoodCategories = value
                RaisePropertyChanged("FoodCategories")
            End If
        End Set
    End Property

    Private m_SelectedFoodCategory As FoodCategoryVM
    Public Property SelectedFoodCategory() As FoodCategoryVM
        Get
            Return m_SelectedFoodCategory
        End Get
        Set(ByVal value As FoodCategoryVM)
            If Not Object.Equals(m_SelectedFoodCategory, value) Then
                m_SelectedFoodCategory = value

                ' The subcategory selection is cleared on every category change, so a subcategory
                ' from the previous category can never stay selected.
                If value Is Nothing Then
                    SelectedFoodSubcategory = Nothing
                    FoodSubcategories = New List(Of FoodSubcategoryForUpcVM)
                Else
                    ' We have a category selected...
                    SelectedFoodSubcategory = Nothing
                    ' Only subcategories whose FoodCategoryID matches the chosen category are
                    ' offered.
                    FoodSubcategories = AllFoodSubcategories.Where(Function(m) m.FoodSubcategoryModel.FoodCategoryID = value.FoodCategoryModel.ID).ToList
                End If

                RaisePropertyChanged("SelectedFoodCategory")
            End If
        End Set
    End Property

    Private m_AllFoodSubcategories As List(Of FoodSubcategoryForUpcVM)
    Public Property AllFoodSubcategories() As List(Of FoodSubcategoryForUpcVM)
        Get
            Return m_AllFoodSubcategories
        End Get
        Set(ByVal value As List(Of FoodSubcategoryForUpcVM))
            If Not Object.Equals(m_AllFoodSubcategories, value) Then
                m_AllFoodSubcategories = value
                RaisePropertyChanged("AllFoodSubcategories")
            End If
        End Set
    End Property

    Private m_FoodSubcategories As List(Of FoodSubcategoryForUpcVM)
    Public Property FoodSubcategories() As List(Of FoodSubcategoryForUpcVM)
        Get
            Return m_FoodSubcategories
        End Get
        Set(ByVal value As List(Of FoodSubcategoryForUpcVM))
            If Not Object.Equals(m_FoodSubcategories, value) Then
                m_FoodSubcategories = value
                RaisePropertyChanged("FoodSubcategories")
            End If
        End Set
    End Property

    Private m_SelectedFoodSubcategory As FoodSubcategoryForUpcVM
    Public Property SelectedFoodSubcategory() As FoodSubcategoryForUpcVM
        Get
            Return m_SelectedFoodSubcategory
        End Get
        Set(ByVal value As FoodSubcategoryForUpcVM)
            If Not Object.Equals(m_SelectedFoodSubcategory, value) Then
                m_SelectedFoodSubcategory = value
                RaisePropertyChanged("SelectedFoodSubcategory")
            End If
        End Set
    End Property

    Private m_CascadeVendors As ObservableCollection(Of VendorCascadeGeographicArea)
    Public Property CascadeVendors() As ObservableCollection(Of VendorCascadeGeographicArea)
        Get
            Return m_CascadeVendors
        End Get
        Set(ByVal value As ObservableCollection(Of VendorCascadeGeographicArea))
            If Not Object.Equals(m_CascadeVendors, value) Then
                m_CascadeVendors = value
                RaisePropertyChanged("CascadeVendors")
            End If
        End Set
    End Property
#End Region

#Region "Private Properties"
    ''' <summary>
    ''' Used by validation.
    ''' </summary>
    ''' <remarks></remarks>
    Private Property ValidateItems As Boolean

#End Region

#End Region

#Region "Command Properties"
    ''' <summary>
    ''' Merge validation errors if we need to...
    ''' </summary>
    Protected Overrides Function IsValidationErrorsMergeRequired(e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
        ' A purely numeric property name is taken to be an item's UPC code. That item's errors are
        ' copied back onto the parent and True is returned, so the base merge is skipped.
        If IsNumeric(e.PropertyName) AndAlso Not String.IsNullOrEmpty(e.PropertyName) Then
            AssociatedObject.ClearValidationError(e.PropertyName)
            ClearValidationErrors(e.PropertyName)

            ' It should be an upc code so find it on the Items...
            Dim itm As PriceSurveyItemVM = AssociatedObject.Items.Where(Function(m) m.UpcCode = e.PropertyName).FirstOrDefault

            ' The item should be found, however make sure!
            If itm IsNot Nothing Then
                For Each vldError As Tuple(Of String, String, Boolean) In itm.ValidationErrors
                    ' We add this back to the parent which will be
                    ' bound to the Price Calc export grid...
                    AssociatedObject.AddValidationError(vldError.Item1, vldError.Item2, vldError.Item3)
                Next
            End If

            Return True
        ElseIf e.PropertyName = "EffectiveDate" OrElse e.PropertyName = "SurveyDate" Then
            ' Always remove these values in the summary when the user changes the values...
            ClearValidationErrors(e.PropertyName)

            Return True
        End If

        Return MyBase.IsValidationErrorsMergeRequired(e)
    End Function
#Region "Add Command"
    Public ReadOnly Property AddCommand As System.Windows.Input.ICommand
        Get
            ' A new command is built on every read. CanExecute depends only on update access.
            Return New RelayCommand(AddressOf OnAdd, Function(x) SecurityManager.HasUpdateAccess(SecurityResources.PriceSurveyAndIntake))
        End Get
    End Property

    Private Sub OnAdd(ByVal NavigateTo As Object)
        ' Access is checked again here because OnAdd is also reached without going through the
        ' command's CanExecute.
        If SelectedFoodSubcategory IsNot Nothing AndAlso SecurityManager.HasUpdateAccess(SecurityResources.PriceSurveyAndIntake) Then
            ' A missing peer group is passed as -1.
            Dim _UpcList As List(Of PriceSurveyUpc) = PriceSurveyVM.GetUPCs(AssociatedObject.PeerGroupID.GetValueOrDefault(-1), AssociatedObject.CreatedDate, SelectedFoodSubcategory.ID)
            ' At this! stage the ONLY way to get here is to have a subcategory that is displayed...

            ' At this point call the EFmethod to add
            ' UPC(s) to the listing, and then display the number added
            Dim number_added As Integer = AssociatedObject.AddUPCs(_UpcList)

            ' Zero added means every UPC in the subcategory is already on the survey.
            If number_added > 0 Then
                PostStatusMessage(SelectedFoodSubcategory.Description & " Food Subcategory was successfully added.")
            Else
                PostStatusMessage("There are not other UPCs within this subcategory, so another row was not added.")
            End If
        End If
    End Sub
#End Region

#Region "Scan Command"
    Public ReadOnly Property ScanCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnScan, Function(x) SecurityManager.HasUpdateAccess(SecurityResources.PriceSurveyScan))
        End Get
    End Property

    Private Sub OnScan(ByVal NavigateTo As Object)
        ' Lookup data is requested before the dialog opens, so the document list has it available.
        AssociatedObject.IncludeLookupData = True
        ScanningDialogsVM.OpenScannerDialog(AssociatedObject.ScannedDocuments, New ScanningDialogsControlVM.ScannerSaveButtonPressedEventHandler(AddressOf OnScanDocumentListSave), Nothing)
    End Sub
#End Region

#Region "Scanned Documents Command"
    Public ReadOnly Property ScannedDocumentListCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnScannedDocumentList)
        End Get
    End Property

    Private Sub OnScannedDocumentList(ByVal NavigateTo As Object)
        AssociatedObject.IncludeLookupData = True
        ScanningDialogsVM.OpenScannedDocumentsListDialog(AssociatedObject.ScannedDocuments, New ScanningDialogsControlVM.ScannedDocumentListSaveButtonPressedEventHandler(AddressOf OnScanDocumentListSave), Nothing)
    End Sub

    Private Sub OnScanDocumentListSave()
        ' The dialog's dirty flag is cleared even when the page is read-only, so the dialog does
        ' not prompt again.
        ScanningDialogsVM.PageIsDirty = False

        If PageIsEnabled Then
            Services.FileService.Current.SaveFiles(Of PriceSurveyToScannedDocument)(AssociatedObject.ScannedDocuments)
            ' Assigning the list to itself makes the property setter run again after the files are
            ' saved.
            AssociatedObject.ScannedDocuments = AssociatedObject.ScannedDocuments
            ' The documents are saved, but the survey itself still needs a save.
            PageIsDirty = True
        End If
    End Sub
#End Region


#Region "Print Command"
    Public ReadOnly Property PrintCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPrint, Function(x) SecurityManager.HasUpdateAccess(SecurityResources.PriceSurveyAndIntake))
        End Get
    End Property

    Private Sub OnPrint(ByVal NavigateTo As Object)
        ' Make sure they have saved this record, because only the saved information will be displayed on the Print/Pdf...
        If AssociatedObject.ID = 0 OrElse PageIsDirty Then
            MessageBoxHelper.Show(StringTable.PriceSurvey.PromptMessages.SaveBeforePrint, "Print Price Survey",
                                  MessageBoxButton.OK, MessageBoxImage.None)
        Else
            AssociatedObject.IncludeLookupData = True

            ' Load the print class with this Price Survey...
            MonitoringVisitDocumentPrintVM = New MonitoringVisitDocumentPrint(AssociatedObject)
            MonitoringVisitDocumentPrintVM.MessageBoxVM = Me.MessageBoxVM
            Me.MonitoringVisitDocumentPrintVM.ShowPopup = True
        End If
    End Sub
#End Region

#Region "Copy Command"
    Public ReadOnly Property CopyCommand As System.Windows.Input.ICommand
        Get
            ' Copying needs approved-survey access rather than the general survey update access.
            Return New RelayCommand(AddressOf OnCopy, Function(x) SecurityManager.HasUpdateAccess(SecurityResources.ApprovedPriceSurvey))
        End Get
    End Property

    Private Sub OnCopy(ByVal NavigateTo As Object)
        Dim res As MessageBoxResult = MessageBoxHelper.Ask(StringTable.PriceSurvey.PromptMessages.ConfirmCopy, "Copy Into New Price Survey",
                                                           MessageBoxButton.YesNo)

        If res = MessageBoxResult.Yes Then
            ' Call the static copy method to copy this price survey to the selected id.
            Copy(AssociatedObject.ID, AssociatedObject.VendorID)
        End If
    End Sub
#End Region

#Region "Show Food Basket Command"
    Public ReadOnly Property ShowFoodBasketCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnShowFoodBasket, Function(x) IsFoodBasketAnalysisVisible AndAlso SecurityManager.HasUpdateAccess(SecurityResources.FoodBasketAnalysesUpdate))
        End Get
    End Property

    Private Sub OnShowFoodBasket(ByVal NavigateTo As Object)
        ' Returning to the previous screen happens when the survey is inactive or when the
        ' redirect reports false.
        If Not AssociatedObject.IsActive OrElse Not VendorShell.RedirectToFoodBasketAnalyses() Then
            OnCancel(Nothing)
        End If
    End Sub

#End Region

#Region "Submit Command"
    Public ReadOnly Property SubmitCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSubmit, Function(x) SecurityManager.HasUpdateAccess(SecurityResources.PriceSurveyAndIntake))
        End Get
    End Property

    ''' <summary>
    ''' Pops up the Price Survey Cascade XAML if appropriate.
    ''' If not, a regular submit occurs.
    ''' </summary>
    ''' <param name="NavigateTo"></param>
    ''' <remarks></remarks>
    Private Sub OnSubmit(ByVal NavigateTo As Object)
        'Load all vendors in given peer group who are the same vendor category as previous survey
        CascadeVendors = GetCascadeVendors(AssociatedObject.PeerGroupID.GetValueOrDefault(0), AssociatedObject.VendorID.GetValueOrDefault(0), AssociatedObject.EffectiveDate)
        ' A submit validates the whole survey including its items. A plain save validates only
        ' EffectiveDate and SurveyDate.
        ValidateItems = True

        ' First validate before proceeding...
        If Me.Validate Then
            ' The cascade popup appears only with cascade access, no warnings, and at least one
            ' geographic area. Otherwise the submit saves at once.
            If (SecurityManager.HasAccess(SecurityResources.CascadePriceSurveyChanges)) AndAlso
                Not HasWarnings AndAlso
                CascadeVendors IsNot Nothing AndAlso
                CascadeVendors.Count > 0 Then
                PriceSurveyCascadePopup = New PriceSurveyCascade(CascadeVendors)
                PriceSurveyCascadePopup.IsVendorListVisibleOnCascadePopup = True
                PriceSurveyCascadePopup.NoVendorsToCascadeMessage = StringTable.PriceSurvey.InformationalMessages.NoVendorsToCascade
                PriceSurveyCascadePopup.VendorId = AssociatedObject.VendorID.GetValueOrDefault(0)
                PriceSurveyCascadePopup.ShowPopup = True
                ' OnSubmitSave runs only when the popup's OK is pressed. Cancel only clears the
                ' cascade IDs, because the status has not been changed yet.
                AddHandler PriceSurveyCascadePopup.CascadeOkPressed, AddressOf OnSubmitSave
                AddHandler PriceSurveyCascadePopup.CancelButtonPressed, AddressOf OnSubmitCancel

            Else
                OnSubmitSave()
            End If
        Else
            ShowValidationErrorSummaryPopup = True
        End If
    End Sub

    ''' <summary>
    ''' After the Cascade popup 'Save and Continue' button has been clicked 
    ''' or after OnSummit has determined that Cascade should not happen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnSubmitSave()
        ' The status is captured before it is forced for the submit. On success it is replaced
        ' with the status re-read from the store, so the Finally block keeps that status; on a
        ' failed save or an exception the original status is put back.
        Dim _CtPriceSurveyStatusID As Integer? = AssociatedObject.ctPriceSurveyStatusID
        Try
            ' This is Nothing when there are no cascade areas, and an empty list when areas exist
            ' but no eligible vendor is checked. Either way Save treats it as no cascade.
            AssociatedObject.VendorIDsToCascade = GetVendorIdsEligibleForCascading(CascadeVendors)
            ' This status is set only while the submit runs. The Finally block below always
            ' replaces it, whatever Save returns or throws.
            AssociatedObject.ctPriceSurveyStatusID = Model.PriceSurvey.SubmittedStatusID
            ' Having passed the ViewModel validation, now validate for Submission
            Dim _Saved As Boolean = Save(True)
            If _Saved Then

                'Added so 'IsActive' will be able to get the ctPriceSurveyStatusID if it has changed
                PostStatusMessage(StringTable.PriceSurvey.InformationalMessages.SubmitSuccess)
                Dim _PriceSurvey As PriceSurvey = PriceSurvey.GetPriceSurvey(AssociatedObject.ID)
                AssociatedObject.ctPriceSurveyStatusID = _PriceSurvey.PriceSurveyStatusID
                ' Updating the captured value here stops the Finally block from reverting the
                ' status the submit produced. OnNotifyVendors checks this status against the
                ' denied statuses.
                _CtPriceSurveyStatusID = _PriceSurvey.PriceSurveyStatusID

                ' After a successful submit, control goes either to vendor notification or to the
                ' food basket step. The notification path itself falls back to the food basket
                ' step when the survey is not denied.
                If Me.NotifyVendor Then
                    OnNotifyVendors(Nothing)
                Else
                    OnShowFoodBasket(Nothing)
                End If
            End If
        Finally
            ' Now reset the status since the Save(False) could be called on a subsequent save which would alter a status to save otherwise.
            AssociatedObject.ctPriceSurveyStatusID = _CtPriceSurveyStatusID
            ' Cascade IDs are cleared after every submit attempt, so a later plain save never
            ' cascades.
            AssociatedObject.VendorIDsToCascade = Nothing
        End Try
    End Sub

    Private Sub OnSubmitCancel()
        AssociatedObject.VendorIDsToCascade = Nothing
    End Sub

#End Region

#Region "Save Command"
    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(x) SecurityManager.HasUpdateAccess(SecurityResources.PriceSurveyAndIntake))
        End Get
    End Property

    Private Sub OnSave(ByVal NavigateTo As Object)
        ClearAllValidationErrors()
        AssociatedObject.ClearValidationErrors()

        ' Errors are cleared first, so only the header date checks decide whether this save
        ' proceeds.
        ValidateItems = False

        ' First validate before proceeding...
        If Me.Validate Then
            If Save(False) Then
                PostStatusMessage(StringTable.PriceSurvey.InformationalMessages.SaveSuccess)

                ' Continue back...
                OnCancel(Nothing)
            End If
        End If
    End Sub
#End Region

#Region "Cancel Command"
    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Mark a flag telling MainShell to reload the nav panel
        VendorNavigationManager.Current.ReloadNavPanel = True

        ''Go back to the Vendor Services home screen
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub
#End Region

#Region "Notify Vendors Command"
    Private Sub OnNotifyVendors(ByVal NavigateTo As Object)
        ' Message list to send out communications to 'denied' vendors
        Dim _List As List(Of Integer) = New List(Of Integer)

        ' Only the current vendor can be added, and only when its reloaded status is one of the
        ' denied statuses. A missing VendorID becomes -1.
        If AssociatedObject.ctPriceSurveyStatusID.IsIn(PriceSurvey.GetDeniedStatuses.ToArray) Then
            ' This vendor has been denied so add them to the list of vendors to send a 'Denied' communication to
            _List.MergeRange({
                                 AssociatedObject.VendorID.GetValueOrDefault(-1)
                             })
        End If

        If _List.Count > 0 Then
            ' Send a message to VendorCommunication in order to send out a notification
            ' to the correct vendors letting them know that thier price survey has been rejected.
            ' Determined by the type of communication, the list of vendors & the current FoodBasket id.
            Dim vm As VendorCommunication = New VendorCommunication(Tormevo.Model.CommunicationTemplateType.Denied,
                                                                    _List,
                                                                    Nothing)
            EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent)().Publish(
                New NavMgrNavigationPayload() With {.View = "VendorCommunication", .ViewModel = vm})
        Else
            OnShowFoodBasket(Nothing)
        End If
    End Sub

#End Region
#End Region

#Region "Methods"

#Region "AddHandlers"
    Protected Overrides Sub AddHandlers()
        MyBase.AddHandlers()

        ' Once the associated object is set a AddHandler needs to be executed on each object...
        If AssociatedObject IsNot Nothing AndAlso AssociatedObject.Items IsNot Nothing Then
            ' Each item's changes feed AssociatedPropertyChanged. Items added after this runs get
            ' no handler from here.
            AssociatedObject _
                .Items _
                .ForEach(Sub(m) AddHandler m.PropertyChanged, AddressOf AssociatedPropertyChanged)
        End If
    End Sub
#End Region

#Region "RemoveHandlers"
    Protected Overrides Sub RemoveHandlers()
        ' Item handlers are removed before the base removal, reversing the order used in
        ' AddHandlers.
        If AssociatedObject IsNot Nothing AndAlso AssociatedObject.Items IsNot Nothing Then
            AssociatedObject _
                .Items _
                .ForEach(Sub(m) RemoveHandler m.PropertyChanged, AddressOf AssociatedPropertyChanged)
        End If

        MyBase.RemoveHandlers()
    End Sub
#End Region

#Region "OnPropertyChanged"
    Protected Overrides Sub OnPropertyChanged(e As System.ComponentModel.PropertyChangedEventArgs)

        ' Check if properties that affect the header validations are affected.
        ' If so then mark the page as dirty.
        Select Case e.PropertyName
            Case "EffectiveDate",
                 "SurveyDate",
                 "AdjustedSurveyPrice",
                 "Items"

                ' Edits to these fields mark the page dirty only when it is editable, so a
                ' read-only view never forces a save.
                If PageIsEnabled Then
                    ' This forces a 'Save' 
                    PageIsDirty = True
                End If
        End Select
    End Sub
#End Region

#Region "Copy"
    Public Shared Sub Copy(Optional ByVal PriceSurveyID As Integer? = Nothing,
                           Optional ByVal VendorID As Integer? = Nothing)

        ' Without a vendor, the vendor currently open in the shell is used. If there is none, 0 is
        ' passed.
        If VendorID.IsEmpty AndAlso VendorShell.CurrentVendor IsNot Nothing Then
            VendorID = VendorShell.CurrentVendor.ID
        End If

        ' Get the price survey, then reroute to the VendorPriceSurvey ViewModel
        Dim PriceSurveyVM As PriceSurveyVM = PriceSurveyVM.CopyPriceSurvey(PriceSurveyID.GetValueOrDefault(0), VendorID.GetValueOrDefault(0))

        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)(). _
                             Publish(New NavMgrNavigationPayload() With {.View = "VendorPriceSurvey",
                                                                         .ViewModel = New VendorPriceSurvey(PriceSurveyVM)})
    End Sub
#End Region

#Region "Open"
    Public Shared Sub Open(Optional ByVal PriceSurveyID As Integer? = Nothing,
                           Optional ByVal VendorID As Integer? = Nothing)

        If VendorID.IsEmpty AndAlso VendorShell.CurrentVendor IsNot Nothing Then
            VendorID = VendorShell.CurrentVendor.ID
        End If

        Dim PriceSurveyVM As PriceSurveyVM = Nothing

        ' A positive ID loads that survey. An ID of exactly 0 creates a new one. A missing ID with
        ' a positive vendor loads the vendor's current survey. A negative ID is treated like a
        ' missing one. If no branch applies, Nothing is passed on.
        If PriceSurveyID.GetValueOrDefault(0) > 0 Then
            PriceSurveyVM = PriceSurveyVM.GetPriceSurvey(PriceSurveyID.GetValueOrDefault(0), VendorID.GetValueOrDefault(0))
        ElseIf PriceSurveyID.Equals(0) Then
            PriceSurveyVM = PriceSurveyVM.GetNewPriceSurvey(VendorID.GetValueOrDefault(0), False)
        ElseIf VendorID.GetValueOrDefault(0) > 0 Then
            PriceSurveyVM = PriceSurveyVM.GetCurrentPriceSurvey(VendorID.GetValueOrDefault(0))
        End If

        Open(PriceSurveyVM)
    End Sub

    Public Shared Sub Open(ByVal PriceSurveyVM As PriceSurveyVM)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)(). _
                             Publish(New NavMgrNavigationPayload() With {.View = "VendorPriceSurvey",
                                                                         .ViewModel = New VendorPriceSurvey(PriceSurveyVM)})
    End Sub

#End Region


#Region "GetValidationWarnings"
    Private Function GetValidationWarnings() As String
        ' Any error that is not a warning turns off the confirmation. The caller then relies on
        ' the empty string to show the summary instead.
        If (From m In ValidationErrors
            Where m.Item2 <> MessageType.Warning
            Select m).Count > 0 Then
            ' There are validation errors that are not a warning so return an empty string...
            Return String.Empty
        End If

        Dim msg As String = "Are you sure you want to continue?"

        ' At this point every entry is a warning, so the count picks the wording. For example, 1
        ' gives "The following warning", and 3 gives "The following warnings" followed by three
        ' lines.
        If ValidationErrors.Count = 1 Then
            msg &= Environment.NewLine & "The following warning will cause the price survey submission to be denied."
        Else
            msg &= Environment.NewLine & "The following warnings will cause the price survey submission to be denied."
        End If

        ValidationErrors.ToList.ForEach(Sub(m) msg &= Environment.NewLine & m.Item1)

        Return msg
    End Function
#End Region

#Region "Validate"
    ''' <summary>
    ''' Withholds the standard Validate method in order to allow for code that will warn the user that a validation issues will cause 
    ''' a price survey submission denial.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' This was to allow just a warning for a validation issue to pop up and the user to be able to choose whether to submit or not.
    ''' </remarks>
    Public Overrides Function Validate() As Boolean
        ' The base result is returned unchanged except when every error is a warning and the user
        ' answers Yes. In that case True lets the save or submit go ahead despite the warnings.
        Dim base_result As Boolean = MyBase.Validate

        If Not base_result Then
            ' We have validation errors
            ' Get a message for possible submission denials
            Dim warningMsg As String = GetValidationWarnings()

            ' An empty message means at least one error is not a warning, so no question is asked
            ' and the summary is shown.
            If warningMsg.IsNotEmpty Then
                ' If there are no messges then there are warnings only so ask the user to ensure they are aware of this
                If MessageBoxHelper.Ask(warningMsg, PageTitle, MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    ' The user will continue so return true so OnSubmit or OnSave will submit or save the Price Survey
                    Return True
                End If
            End If

            ' The user will not continue or this validation hid all messages so show the validation error summary
            IsValidationErrorSummaryVisible = True
        End If

        Return base_result
    End Function

    Protected Overrides Sub OnValidate()
        If ValidateItems Then
            AssociatedObject.Validate()
            AssociatedObject.RaiseEffectiveDateValidationsChanged()
        Else
            AssociatedObject.Validate("EffectiveDate", "SurveyDate")
            AssociatedObject.RaiseEffectiveDateValidationsChanged()
        End If
    End Sub
#End Region

#Region "Save"
    Public Function Save(ByVal bSubmit As Boolean) As Boolean
        Try
            ' Make sure we have not saved before or there are unsaved changes...
            If AssociatedObject.ID = 0 OrElse PageIsDirty OrElse bSubmit Then
                AssociatedObject.IncludeLookupData = True

                ' The cascade flag is passed only on the regular save path. A submit reads
                ' VendorIDsToCascade from the object itself.
                Dim _IsCascade As Boolean = AssociatedObject.VendorIDsToCascade IsNot Nothing AndAlso AssociatedObject.VendorIDsToCascade.Count > 0

                ' The submit call does not reassign AssociatedObject, but the regular save
                ' replaces it with the returned object.
                If bSubmit Then
                    ' Submit the price survey
                    PriceSurveyVM.SubmitPriceSurvey(AssociatedObject)
                Else
                    ' Regular save
                    AssociatedObject = PriceSurveyVM.SavePriceSurvey(AssociatedObject,
                                                                     _IsCascade,
                                                                     False)
                End If

                ' Update the ValidationErrors in case the save added additional errors
                ' This check must be kept here and not placed in the command otherwise 
                ' when auto-save occurs if another item is clicked on within the nav this 
                ' code will not keep the form in followup mode
                RaisePropertyChanged("AssociatedObject")
                PageIsDirty = False
            End If

        Catch ex As PriceSurveyValidationException
            ' Check if the exception occured because of an approved price survey existing for the selected effective date.
            ClearAllValidationErrors()

            ' Only PriceSurveyValidationException is turned into validation messages here. Any
            ' other exception reaches the caller.
            Select Case ex.PriceSurveySubmissionRule
                Case PriceSurvey.PriceSurveySubmissionRule.TooManyFuturePriceSurveys
                    AddValidationError("PriceSurveySubmission",
                                       StringTable.PriceSurvey.ValidationErrorMessages.SubmissionValidationExceededMaximumFuturePriceSurveys,
                                       MessageType.Erratum)

                Case PriceSurvey.PriceSurveySubmissionRule.DuplicateEffectiveDate
                    ' This error is attached to the EffectiveDate field of the survey rather than
                    ' the page summary, so it shows next to the date.
                    AssociatedObject.AddValidationError("EffectiveDate",
                                                        StringTable.PriceSurvey.ValidationErrorMessages.SubmissionValidationDuplicateEffectiveDates,
                                                        False)

                    AssociatedObject.RaiseEffectiveDateValidationsChanged()

                Case PriceSurvey.PriceSurveySubmissionRule.MissingMinimumInventory
                    ' Special handling is needed for this rule, as a message could exist detailing all missing upc's, not just one part.
                    AddMissingMinimumInventoryValidationMessages(ex.Message)

                Case Else
                    AddValidationError("PriceSurveySubmission", ex.Message, MessageType.Erratum)
            End Select

            ' Every handled submission rule shows the summary and makes Save return False.
            IsValidationErrorSummaryVisible = True

            ' The save failed...
            Return False
        End Try



        Return True
    End Function
#End Region

#Region "AddMissingMinimumInventoryValidationMessages"
    Private Sub AddMissingMinimumInventoryValidationMessages(ByVal ErrorMessage As String)


        If Not String.IsNullOrEmpty(ErrorMessage) Then
            ' The message is expected to hold one entry per line in the form "key - text". For
            ' example, "A1 - missing" is stored under key "A1" with the whole line as its message.
            Dim _ErrorMessages As String() = ErrorMessage.Split(New String() {Environment.NewLine}, StringSplitOptions.None)

            If _ErrorMessages.Any() Then

                ' Iterate through all of the "PSI - Erratum message" parts split by the environment new line.
                For Each _ItemErrorMessage In _ErrorMessages
                    ' Split the PSI part from the message
                    Dim _PsiErrorMessagePart As String() = _ItemErrorMessage.Split(New String() {" - "}, StringSplitOptions.None)

                    ' If the error message is properly formatted then use the PSI part as the key and the entire error message as the value.
                    If Not _PsiErrorMessagePart Is Nothing AndAlso _PsiErrorMessagePart.Length > 1 Then
                        ' Only the text before the first " - " becomes the key. Lines without " -
                        ' " are dropped.
                        AddValidationError(_PsiErrorMessagePart(0), _ItemErrorMessage, MessageType.Erratum)
                    End If
                Next
            End If
        End If
    End Sub
#End Region

#Region "VendorPriceSurvey_PropertyChanged"
    Private Sub VendorPriceSurvey_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "SelectedFoodSubcategory"
                ' Choosing a subcategory adds its UPCs at once through OnAdd.
                OnAdd(Nothing)
        End Select
    End Sub

#End Region

#Region "GetVendors"
    ''' <summary>
    ''' Starts out very similar to IA RulesAndIneligibleRulesRules
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Function ConvertModelListForTreeView(ByVal VendorModelsList As List(Of Model.VendorSearchResult)) As ObservableCollection(Of VendorCascadeGeographicArea)

        ' One area node is built per distinct GeographicAreaID, in the order each ID first
        ' appears. An empty vendor list gives an empty collection.
        Dim _VendorCascadeGeographicAreas As ObservableCollection(Of VendorCascadeGeographicArea) = New ObservableCollection(Of VendorCascadeGeographicArea)

        'Get Distinct GeoAreaID's
        Dim _GAs = VendorModelsList.Select(Function(vendor) vendor.GeographicAreaID).Distinct.ToList

        '1. Get each one and then loop, creating a subset for each
        If _GAs IsNot Nothing AndAlso _GAs.Count > 0 Then

            For Each _GA In _GAs
                'Get only those vendors for this _GA
                Dim _GeoVendorList = (From _Vendor In VendorModelsList
                                Where _Vendor.GeographicAreaID = _GA).Select(Function(_Vendor) New VendorPriceSurveyCascade() With
                                                                                                          {
                                                                                                              .VendorID = _Vendor.ID,
                                                                                                              .VendorName = _Vendor.Name,
                                                                                                              .GeographicAreaName = _Vendor.GeographicAreaName,
                                                                                                              .IsEligibleForPriceSurveyCascade = _Vendor.IsEligibleForPriceSurveyCascade,
                                                                                                              .VendorAddressDisplay = _Vendor.Address1 & ", " & _Vendor.City & ", " & _Vendor.StateName & "  " & _Vendor.ZipCode,
                                                                                                              .VendorSNAPId = _Vendor.SNAPID,
                                                                                                              .WicId = _Vendor.WicID
                                                                                                          }).ToList

                'Bind the Main TreeView
                Dim _vcga As New VendorCascadeGeographicArea

                'Define a new collection to hold VendorCascadeGeographicArea - VendorPriceSurveyCascade items
                _vcga.VendorPriceSurveyCascades = New ObservableCollection(Of VendorPriceSurveyCascade)

                'And populate a geograpic area object with the list of _GeoVendorPriceSurveyCascadeList
                For Each _vpsc As VendorPriceSurveyCascade In _GeoVendorList
                    ' Every vendor in the group sets the name, so the node keeps the area name of
                    ' the last vendor in the group.
                    _vcga.Name = _vpsc.GeographicAreaName 'Set GA name
                    _vcga.VendorPriceSurveyCascades.Add(_vpsc)
                Next
                _VendorCascadeGeographicAreas.Add(_vcga)
            Next
        End If

        Return _VendorCascadeGeographicAreas
    End Function

    Public Shared Function GetCascadeVendors(ByVal PeerGroupID As Integer,
                                                  ByVal VendorID As Integer,
                                                  ByVal EffectiveDate As Date?) As ObservableCollection(Of VendorCascadeGeographicArea)
        Return ConvertModelListForTreeView(PriceSurvey.GetCascadeVendors(PeerGroupID, VendorID, EffectiveDate))
    End Function

    Private Shared Function GetVendorIdsEligibleForCascading(ByVal VendorCascadeGeographicAreas As ObservableCollection(Of VendorCascadeGeographicArea)) As List(Of Integer)
        Dim _VendorIDs As List(Of Integer) = Nothing

        If VendorCascadeGeographicAreas IsNot Nothing AndAlso
            VendorCascadeGeographicAreas.Count > 0 Then
            _VendorIDs = New List(Of Integer)

            For Each _VendorCascadeGeographicArea As VendorCascadeGeographicArea In VendorCascadeGeographicAreas
                ' A vendor is cascaded only if it is both eligible and checked in the popup.
                Dim _VendorsToCascade As List(Of VendorPriceSurveyCascade) = _VendorCascadeGeographicArea _
                        .VendorPriceSurveyCascades _
                        .Where(Function(_VendorToCascade) _VendorToCascade.IsEligibleForPriceSurveyCascade AndAlso _VendorToCascade.IsChecked) _
                        .ToList

                If _VendorsToCascade IsNot Nothing AndAlso
                    _VendorsToCascade.Count > 0 Then
                    For Each _VendorToCascade As VendorPriceSurveyCascade In _VendorsToCascade
                        _VendorIDs.Add(_VendorToCascade.VendorID)
                    Next
                End If
            Next
        End If

        Return _VendorIDs
    End Function
#End Region

#End Region


    ''' <summary>
    ''' The vendor price survey screen over that survey; it is editable until its own state makes it
    ''' read-only.
    ''' </summary>
    Public Sub New(ByVal PriceSurvey As PriceSurveyVM)
        MyBase.New(PriceSurvey, False)
    End Sub
End Class
