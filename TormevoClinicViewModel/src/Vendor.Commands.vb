' Supplies the vendor page's commands and the handlers behind them. Every command property builds
' a new RelayCommand on each read, and most pair a handler with a permission or page-state check.
' Saving runs from OnSave, which validates and rejects a duplicate SNAP ID, into OnThreadedSave.
' OnThreadedSave writes the vendor in one transaction, then reloads it, publishes the change and
' sends it to EBT in the background. Contact and owner popups open child view models whose Save
' and Cancel events call back into this class, and hours-of-operation and zip-code events drive
' validation and slot availability.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Threading.Tasks
Imports Tormevo.Framework.Common
Imports Tormevo.Model
Imports System.Transactions
Imports Tormevo.Clinic.ViewModel.Events

Partial Public Class Vendor : Inherits ViewModelBase : Implements ISavable, IOverrideShowVendorHeader
    ''' <summary>
    ''' The enable lambdas read current state each time they are evaluated, not values captured when
    ''' the command was built, so a command that is read once still reflects later permission or
    ''' page changes.
    ''' </summary>
    Public ReadOnly Property NavToVendorParent As ICommand
        Get
            Return New RelayCommand(AddressOf OnNavToVendorParent, Function() CanNavToVendorParent())
        End Get
    End Property

    Public ReadOnly Property NavToEditVendorParent As ICommand
        Get
            Return New RelayCommand(AddressOf OnNavToEditVendorParent, Function() CanNavToEditVendorParent())
        End Get
    End Property

    Public ReadOnly Property NavToExistingCorporationsPopup As ICommand
        Get
            Return New RelayCommand(AddressOf OnExistingCorporationsPopup, Function() CanNavToExistingCorporationsPopup())
        End Get
    End Property

    Public ReadOnly Property CopySundayHoursOfOperation As ICommand
        Get
            Return New RelayCommand(AddressOf OnCopySundayHoursOfOperation, Function() True)
        End Get
    End Property

    Public ReadOnly Property CopyMondayHoursOfOperation As ICommand
        Get
            Return New RelayCommand(AddressOf OnCopyMondayHoursOfOperation, Function() True)
        End Get
    End Property

    ''' <summary>
    ''' Adding a formula supplier needs update access to the formula function code, while the edit
    ''' command below needs only HasAccess; the grocery pair follows the same split.
    ''' </summary>
    Public ReadOnly Property NavToFormulaSupplier As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnFormulaSupplier, Function() SecurityManager.HasUpdateAccess(CInt(AppFunctionCodeType.VendorBasicFormula), True))
        End Get
    End Property

    Public ReadOnly Property NavToEditFormulaSupplier As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnEditFormulaSupplier, Function() SecurityManager.HasAccess(CInt(AppFunctionCodeType.VendorBasicFormula), True))
        End Get
    End Property

    Public ReadOnly Property NavToGrocerySupplier As ICommand
        Get
            Return New RelayCommand(AddressOf OnGrocerySupplier, Function() SecurityManager.HasUpdateAccess(CInt(AppFunctionCodeType.VendorBasicGrocery), True))
        End Get
    End Property

    Public ReadOnly Property NavToEditGrocerySupplier As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditGrocerySupplier, Function() SecurityManager.HasAccess(CInt(AppFunctionCodeType.VendorBasicGrocery), True))
        End Get
    End Property


    ''' <summary>
    ''' The contact and owner popup commands check HasUpdateAccess for their function codes, while
    ''' the delete and edit commands further down check only HasAccess.
    ''' </summary>
    Public ReadOnly Property ContactPopupCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnContactPopup, AddressOf ContactCommand_CanExecure)
        End Get
    End Property
    Private Function ContactCommand_CanExecure(ByVal e As Object) As Boolean
        Return SecurityManager.HasUpdateAccess(AppFunctionCodeType.VendorContact, True)
    End Function

    Public ReadOnly Property OwnerPopupCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnOwnerPopup, AddressOf OwnerPopupCommand_CanExecute)
        End Get
    End Property

    Private Function OwnerPopupCommand_CanExecute(sender As Object) As Boolean
        Return SecurityManager.HasUpdateAccess(AppFunctionCodeType.VendorOwner, True)
    End Function

    Public ReadOnly Property DeleteContact() As System.Windows.Input.ICommand
        Get
            ' The check ignores the command parameter and passes Me;
            ' RemoveContactCommand_CanExecure does not use its argument anyway.
            Return New RelayCommand(AddressOf OnRemoveContact, Function() RemoveContactCommand_CanExecure(Me))
        End Get
    End Property

    Private Function RemoveContactCommand_CanExecure(ByVal e As Object) As Boolean
        Return SecurityManager.HasAccess(AppFunctionCodeType.VendorContact, True)
    End Function


    Public ReadOnly Property EditContact() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnEditContact, AddressOf EditContactCommand_CanExecure)
        End Get
    End Property

    Private Function EditContactCommand_CanExecure(ByVal e As Object) As Boolean
        Return SecurityManager.HasAccess(AppFunctionCodeType.VendorContact, True)
    End Function

    Public ReadOnly Property DeleteOwner() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveOwner, Function() DeletevendorOwnerCommand_CanExecute(Me))
        End Get
    End Property
    Private Function DeletevendorOwnerCommand_CanExecute(obj As Object) As Boolean
        Return SecurityManager.HasAccess(AppFunctionCodeType.VendorOwner, True)
    End Function

    Public ReadOnly Property EditVendorOwner As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditVendorOwner, AddressOf EditvendorOwnerCommand_CanExecute)
        End Get
    End Property
    Private Function EditvendorOwnerCommand_CanExecute(obj As Object) As Boolean
        Return SecurityManager.HasAccess(AppFunctionCodeType.VendorOwner, True)
    End Function

    Public ReadOnly Property AuthorizedStatesPopup As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAuthorizedStatesPopup, Function() SecurityManager.HasAccess(CInt(AppFunctionCodeType.VendorAuthorizedStates), True))
        End Get
    End Property

    ''' <summary>
    ''' Counts contacts flagged primary, and returns 0 when VendorContacts is Nothing. For example,
    ''' three contacts with one primary give 1. OnContactPopup and OnEditContact use this count to
    ''' decide whether the primary check box can be changed.
    ''' </summary>
    Public ReadOnly Property IsPrimaryCount() As Integer
        Get
            If VendorContacts IsNot Nothing Then
                Return (From x In VendorContacts Where x.IsPrimaryContact = True).Count
            Else
                Return 0
            End If
        End Get

    End Property

    Public ReadOnly Property ChangeIsCopyVisible() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnChangeIsCopyVisible, Function() CanChangeIsCopyVisible)
        End Get
    End Property


    ''' <summary>
    ''' Links zip code changes to the slot recalculation. Nothing is attached when PhysicalAddressVM
    ''' is Nothing, so this must run after that view model is set.
    ''' </summary>
    Private Sub AddHandlerForZipCode()
        If Me.PhysicalAddressVM IsNot Nothing Then
            AddHandler PhysicalAddressVM.ZipCodeChanged, AddressOf SetGeographicAreaAvailability
        End If
    End Sub

    ''' <summary>
    ''' Removing each handler before adding it means repeated calls leave one subscription per day
    ''' instead of stacking duplicates. Removing a handler that was never attached does nothing in
    ''' VB. All seven day fields must be non-null when this runs.
    ''' </summary>
    Private Sub AddHandlersForHoursOfOperation()
        RemoveHandler m_SundayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        RemoveHandler m_MondayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        RemoveHandler m_TuesdayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        RemoveHandler m_WednesdayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        RemoveHandler m_ThursdayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        RemoveHandler m_FridayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        RemoveHandler m_SaturdayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        AddHandler m_SundayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        AddHandler m_MondayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        AddHandler m_TuesdayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        AddHandler m_WednesdayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        AddHandler m_ThursdayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        AddHandler m_FridayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
        AddHandler m_SaturdayHoursOfOperation.PropertyChangedValidate, AddressOf OnHoursOfOperationPropertyChangedValidate
    End Sub

    ''' <summary>
    ''' Validates one day's hours when its StartTime or EndTime changes. The day's enum name builds
    ''' the vendor-level key, so Day Monday with a StartTime change gives "MondayStartTime". The
    ''' same message is added both to the day model, under its own property name, and to this view
    ''' model, under the day key.
    ''' </summary>
    Private Sub OnHoursOfOperationPropertyChangedValidate(ByVal model As Object, ByVal e As PropertyChangedEventArgs)
        Dim modelHoursOfOperation As VendorHoursOfOperation = TryCast(model, VendorHoursOfOperation)
        ' Read-only pages and senders that are not VendorHoursOfOperation skip validation
        ' entirely.
        If modelHoursOfOperation Is Nothing OrElse PageIsReadOnly Then Return
        Dim dayProperty As String = System.Enum.GetName(GetType(VendorHoursOfOperation.DayOfWeek), modelHoursOfOperation.Day)
        Select Case e.PropertyName
            Case "StartTime"
                Dim startTimePropertyName As String = dayProperty & "StartTime"
                ' Clearing first means that once a start time is filled in, the earlier
                ' required-time error on this key goes away.
                ClearValidationErrors(startTimePropertyName)
                Dim message As String
                ' A day marked 24-hour or closed needs no start time, so no error is added for it.
                If modelHoursOfOperation.TwentyFourHours OrElse modelHoursOfOperation.Closed Then
                ElseIf Not modelHoursOfOperation.StartTime.HasValue Then
                    message = String.Format(StringTable.Vendor.ValidationErrorMessages.HOOStartTimeRequired, dayProperty)
                    modelHoursOfOperation.AddValidationError(e.PropertyName, message, MessageType.Erratum)
                    AddValidationError(startTimePropertyName, message, MessageType.Erratum)
                ElseIf Not modelHoursOfOperation.EndTime.HasValue Then
                Else
                End If
            ' Mirrors the StartTime case with the "EndTime" key, e.g. "MondayEndTime", and the
            ' end-time-required message.
            Case "EndTime"
                Dim endTimePropertyName As String = dayProperty & "EndTime"
                ClearValidationErrors(endTimePropertyName)
                Dim message As String
                If modelHoursOfOperation.TwentyFourHours OrElse modelHoursOfOperation.Closed Then
                ElseIf Not modelHoursOfOperation.EndTime.HasValue Then
                    message = String.Format(StringTable.Vendor.ValidationErrorMessages.HOOEndTimeRequired, dayProperty)
                    modelHoursOfOperation.AddValidationError(e.PropertyName, message, MessageType.Erratum)
                    AddValidationError(endTimePropertyName, message, MessageType.Erratum)
                ElseIf Not modelHoursOfOperation.StartTime.HasValue Then
                Else
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Recomputes slot availability after a zip code change. PhysicalAddressVM and its County are
    ''' read directly, so both must be non-null. The area is looked up from the county ID and zip
    ''' code together.
    ''' </summary>
    Private Sub SetGeographicAreaAvailability()
        m_GeographicArea = Model.GeographicArea.DetermineGeographicArea(Me.PhysicalAddressVM.County.ID, Me.PhysicalAddressVM.ZipCode)

        ' With no authorization, availability comes from free slots. Slots 10 with 9 vendors in
        ' the area leaves 1, so a slot is assigned and all override flags are cleared. Slots 10
        ' with 10 vendors leaves 0, so no slot is available and an override becomes available and
        ' required but not yet authorized.
        If Me.VendorAuthorization Is Nothing Then
            If m_GeographicArea IsNot Nothing Then
                ' When the area has no slot count, TotalSlots, Availability and the override flags
                ' all keep their previous values.
                If m_GeographicArea.Slots IsNot Nothing Then
                    Dim GeographicAreaAvailability = CInt(m_GeographicArea.Slots)
                    TotalSlots = GeographicAreaAvailability.ToString()
                    Dim NoOfVendors = Model.GeographicArea.GetNumberOfVendorsInGeographicArea(m_GeographicArea.ID)
                    Dim result = GeographicAreaAvailability - NoOfVendors
                    If result > 0 Then
                        Availability = "Slot Assigned"
                        SlotOverrideAvailable = False
                        SlotOverrideRequired = False
                        SlotOverrideAuthorized = False
                    Else
                        Availability = "No Slot Available"
                        SlotOverrideAvailable = True
                        SlotOverrideRequired = True
                        SlotOverrideAuthorized = False
                    End If
                End If
            Else
                ' When no area matches, the page shows zero slots; the override flags are not
                ' touched on this branch.
                TotalSlots = "0"
                Availability = "No Slots Available"
            End If
        Else
            ' When an authorization already exists, the displayed status follows its stored
            ' SlotOverrideRequired instead of the free-slot count. When that stored value is
            ' Nothing, Availability is left unchanged.
            If m_GeographicArea IsNot Nothing Then
                If m_GeographicArea.Slots IsNot Nothing Then
                    Dim GeographicAreaAvailability = CInt(m_GeographicArea.Slots)
                    TotalSlots = GeographicAreaAvailability.ToString()
                    Dim NoOfVendors = Model.GeographicArea.GetNumberOfVendorsInGeographicArea(m_GeographicArea.ID)
                    Dim result = GeographicAreaAvailability - NoOfVendors

                    If (Me.VendorAuthorization.SlotOverrideRequired IsNot Nothing AndAlso Me.VendorAuthorization.SlotOverrideRequired = False) Then
                        Availability = "Slot Assigned"
                    ElseIf (Me.VendorAuthorization.SlotOverrideRequired IsNot Nothing AndAlso Me.VendorAuthorization.SlotOverrideRequired = True) Then

                        SlotOverrideAvailable = True
                        Availability = "No Slot Available"
                    End If

                End If
            Else
                TotalSlots = "0"
                Availability = "No Slots Available"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the audit panel from the loaded vendor model, so m_VendorModel must be set first.
    ''' Each creator and modifier ID is turned into a user name through AppUser.GetUser.
    ''' </summary>
    Private Sub InitializeAuditDetails()
        m_AuditDetailsVM = New AuditDetails()
        m_AuditDetailsVM.CreatedDate = m_VendorModel.CreatedDate
        m_AuditDetailsVM.CreatedByUser = AppUser.GetUser(m_VendorModel.CreatedByAppUserID).UserName
        m_AuditDetailsVM.LastModifiedDate = m_VendorModel.LastModifiedDate
        m_AuditDetailsVM.LastModifiedByUser = AppUser.GetUser(m_VendorModel.LastModifiedByAppUserID).UserName
    End Sub

    Private Sub OnWIC50()
    End Sub

    ''' <summary>
    ''' Reloads the formula suppliers, moving any supplier named "Other Source" to the end, e.g. A,
    ''' Other Source, B becomes A, B, Other Source. If several suppliers carry that name, only the
    ''' last one read is kept. FormulaSuppliers must already hold a collection, because Clear is
    ''' called on it before it is replaced.
    ''' </summary>
    Public Sub GetAllFormulaSupplier()
        FormulaSuppliers.Clear()
        FormulaSuppliers = New ObservableCollection(Of FormulaSupplierVM)
        Dim FormulaSuppliersModel As List(Of Tormevo.Model.FormulaSupplier) = Tormevo.Model.FormulaSupplier.GetAllFormulaSuppliers().ToList()
        Dim DefaultFormulaSupplier As Tormevo.Model.FormulaSupplier = Nothing
        For Each FormulaSupplier As Tormevo.Model.FormulaSupplier In FormulaSuppliersModel
            Dim FormulaSupplierVM = New FormulaSupplierVM()
            FormulaSupplierVM.ID = FormulaSupplier.ID
            FormulaSupplierVM.DisplayName = FormulaSupplier.Name
            FormulaSupplierVM.FormulaSupplierModel = FormulaSupplier
            FormulaSupplierVM.IsActive = FormulaSupplier.IsActive
            If FormulaSupplier.Name = "Other Source" Then
                DefaultFormulaSupplier = FormulaSupplier
            Else
                FormulaSuppliers.Add(FormulaSupplierVM)

            End If
        Next
        If DefaultFormulaSupplier IsNot Nothing Then
            Dim DefaultFormulaSupplierVM = New FormulaSupplierVM()
            DefaultFormulaSupplierVM.ID = DefaultFormulaSupplier.ID
            DefaultFormulaSupplierVM.DisplayName = DefaultFormulaSupplier.Name
            DefaultFormulaSupplierVM.FormulaSupplierModel = DefaultFormulaSupplier
            DefaultFormulaSupplierVM.IsActive = DefaultFormulaSupplier.IsActive
            FormulaSuppliers.Add(DefaultFormulaSupplierVM)
        End If
        ' Raised by name so bindings pick up the replaced collection.
        RaisePropertyChanged("FormulaSuppliers")
    End Sub

    ''' <summary>
    ''' Follows the same ordering rule as GetAllFormulaSupplier, with "Other Source" appended last.
    ''' Unlike the formula list, IsActive is not copied onto these view models.
    ''' </summary>
    Public Sub GetAllGrocerySupplier()
        GrocerySuppliers.Clear()
        GrocerySuppliers = New ObservableCollection(Of GrocerySupplierVM)
        Dim GrocerySuppliersModel As List(Of Model.GrocerySupplier) = Model.GrocerySupplier.GetAllGrocerySuppliers().ToList()
        Dim DefaultGrocerySupplier As Model.GrocerySupplier = Nothing
        For Each FGrocerySupplier As Model.GrocerySupplier In GrocerySuppliersModel
            Dim GrocerySupplierVM = New GrocerySupplierVM()
            GrocerySupplierVM.ID = FGrocerySupplier.ID
            GrocerySupplierVM.DisplayName = FGrocerySupplier.Name
            GrocerySupplierVM.GrocerySupplierModel = FGrocerySupplier
            If FGrocerySupplier.Name = "Other Source" Then
                DefaultGrocerySupplier = FGrocerySupplier
            Else
                GrocerySuppliers.Add(GrocerySupplierVM)
            End If
        Next
        If DefaultGrocerySupplier IsNot Nothing Then
            Dim DefaultGrocerySupplierVM = New GrocerySupplierVM()
            DefaultGrocerySupplierVM.ID = DefaultGrocerySupplier.ID
            DefaultGrocerySupplierVM.DisplayName = DefaultGrocerySupplier.Name
            DefaultGrocerySupplierVM.GrocerySupplierModel = DefaultGrocerySupplier
            GrocerySuppliers.Add(DefaultGrocerySupplierVM)
        End If
        RaisePropertyChanged("GrocerySuppliers")
    End Sub

    Private Function OnSave(NavigateT222 As Object) As Boolean
        ' IsSaving is set first, and CanOnSave and CanOnCancel both return False while it is set,
        ' so Save and Cancel stay disabled until it is reset.
        IsSaving = True

        ' This flag is cleared here and read at the end of OnThreadedSave. Unless something sets
        ' it in between, the save ends by publishing navigation to the vendor authorization page.
        m_CorpAddEditFlag = False
        If ValidateCheck() Then
            ' A non-null SNAP ID is trimmed into the model before SNAPIDCheck runs. On a
            ' duplicate, the save stops with IsSaving reset so the user can correct the ID and
            ' retry.
            If SNAPID IsNot Nothing Then
                m_VendorModel.VendorSNAPId = SNAPID.Trim
                If m_VendorModel.SNAPIDCheck Then
                    ShowMessageBox("A Vendor with SNAP ID " & SNAPID & " already exists", "Vendor", MessageBoxButton.OK,
                                   MessageBoxImage.Information, Nothing, False)
                    IsSaving = False
                    Return False
                End If
            End If
            ' The authorization step is recorded before the vendor itself is written. Item1 of the
            ' returned tuple tells the navigation manager whether to reload its panel.
            VendorNavigationManager.Current.ReloadNavPanel = Tormevo.Model.VendorAuthorization.UpdateVendorAuthorizationStep(m_VendorAuthorizationToModify, Tormevo.Model.VendorAuthorization.SystemVendorAuthorizationSteps.VendorInitialApprovalSubmitApplication, Nothing).Item1
            IsPageLoading = True
            ' The navigation parameter travels with OnThreadedSave to the asynchronous task, and
            ' IsPageLoading stays set until that save clears it.
            StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSave, NavigateT222))
        Else
            ' On failed validation the error summary is shown and IsSaving is reset, which enables
            ' the buttons again.
            IsSaving = False
            IsValidationErrorSummaryVisible = True
            RaisePropertyChanged()
        End If
    End Function

    Public Function CanOnSave(ByVal sender As Object) As Boolean
        Return Not IsSaving
    End Function

    ''' <summary>
    ''' ISavable: saves through the same path as the Save button.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        Return OnSave(Nothing)
    End Function

    ''' <summary>
    ''' Runs the same ValidateCheck that OnSave uses, without saving anything.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        Return ValidateCheck()
    End Function

    ''' <summary>
    ''' Performs the actual write. CopyValues runs before the transaction opens, so nothing it does
    ''' is covered by the scope.
    ''' </summary>
    Private Sub OnThreadedSave(Paramater As Object)
        CopyValues()
        Using scope As New Transactions.TransactionScope()
            ' A checked slot override becomes authorized and no longer required before both flags
            ' are passed to Save.
            If SlotOverrideChecked Then
                SlotOverrideRequired = False
                SlotOverrideAuthorized = True
            End If

            ' save the vendor changes


            Dim AssessmentAnswersCollection As New List(Of AssessmentAnswer)
            ' Assessment answers are collected only when a question list exists; otherwise an
            ' empty list is saved.
            If QuestionList IsNot Nothing Then
                AssessmentAnswersCollection = UpdateAssessmentAnswers()

            End If


            m_VendorModel.Save(Me.VendorStatus, m_VendorModel.CurrentPhysicalAddress, m_VendorOperationModel, m_VendorHoursOfOperations, m_VendorOwnersModel, m_VendorToVendorOwnersModel _
        , m_VendorOperationToStates, SlotOverrideRequired, SlotOverrideAuthorized, AssessmentAnswersCollection)





            ' Complete commits the transaction. If Save throws, Complete is skipped, disposing the
            ' scope rolls the work back, and the exception means nothing after the Using block
            ' runs.
            scope.Complete()
        End Using
        'Create wic task when vendor is assigned to local agency
        If (SystemConfiguration.Current.RestrictVendorManagementToLocalAgencies) AndAlso ((SelectedLocalAgency IsNot Nothing OrElse Me.m_OriginalLocalAgencyID.GetValueOrDefault() > 0) AndAlso (SelectedLocalAgency Is Nothing OrElse SelectedLocalAgency.ID <> Me.m_OriginalLocalAgencyID.GetValueOrDefault())) Then
            Dim LocalAgencyID As Integer? = If(SelectedLocalAgency Is Nothing, New Integer?(0), SelectedLocalAgency.ID)
            WICTask.CreateWICTaskForVendorLocalAgencyAssigned(m_VendorModel.ID, LocalAgencyID, StringTable.Vendor.InformationalMessages.VendorLAAssigned)
        End If
        PostStatusMessage(String.Format(StringTable.Vendor.InformationalMessages.SaveSuccess, m_Name))
        PageIsDirty = False
        IsPageLoading = False

        ' refresh vendor 
        m_VendorModel = Tormevo.Model.Vendor.GetVendor(m_VendorModel.ID)
        ' Subscribers receive the model just reloaded after the commit, not the instance that was
        ' edited. The EBT update below reads this same reloaded model.
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.Vendor.CurrentVendorChangedEvent)().Publish(m_VendorModel)

        ' The save continues without waiting for the EBT update.
        AddorUpdateVendorInEBTAsynchronously()

        If Not m_CorpAddEditFlag Then
            Dim VendorServicesEvent = EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent)()
            Dim VendorAuthorizationVM = New VendorAuthorization
            VendorServicesEvent.Publish("VendorAuthorization")
        End If

    End Sub

    ''' <summary>
    ''' Returns the question list's selected answers, or an empty list when m_QuestionList is
    ''' Nothing.
    ''' </summary>
    Private Function UpdateAssessmentAnswers() As System.Collections.Generic.IList(Of Tormevo.Model.AssessmentAnswer)
        Dim AssessmentAnswersCollection As IList(Of AssessmentAnswer) = New List(Of AssessmentAnswer)
        If m_QuestionList IsNot Nothing Then
            AssessmentAnswersCollection = m_QuestionList.SelectedAnswers

        End If

        Return AssessmentAnswersCollection
    End Function

    Private Sub AddorUpdateVendorInEBTAsynchronously()
        ' Starts the EBT update on a task that is not awaited, so its failures do not reach the
        ' save path. The lambda reads m_VendorModel when the task runs, not when it is queued. The
        ' request is marked disconnected whenever the proxy reports it is not online.
        Task.Factory.StartNew(Sub()

                                  Dim EBTRequest As New EBTUpdateVendorRequest With {.VendorID = m_VendorModel.ID,
                                                                                       .IsDisconnected = Not ProxyService.DisconnectedParameters.Online}

                                  DataServicesFactory.GetVendorDataservice().CreateOrUpdateVendorInEBT(EBTRequest)
                              End Sub)

    End Sub
    ''' <summary>
    ''' Cancelling restores the physical and mailing addresses kept in the temp fields onto
    ''' VendorShell.CurrentVendor. It then clears the dirty flag and publishes the navigate-back
    ''' event.
    ''' </summary>
    Private Sub OnCancel(NavigateTo As Object)
        If Not IsNothing(m_TempPhysicalAddressVM) Then
            VendorShell.CurrentVendor.CurrentPhysicalAddress = m_TempPhysicalAddressVM
        End If
        If Not IsNothing(m_TempMailingAddressVM) Then
            VendorShell.CurrentVendor.MailingAddress = m_TempMailingAddressVM
        End If
        PageIsDirty = False
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Public Function CanOnCancel(ByVal sender As Object) As Boolean
        Return Not IsSaving
    End Function

    'Contacts
    Private Sub OnContactPopup(NavigateTo As Object)
        ' Opens the add-contact popup by wrapping a blank contact marked IsNew in a view model
        ' parented to this vendor. The primary check box is enabled only when no contact is
        ' primary yet, so an IsPrimaryCount of 1 disables it.
        Dim NewContact As New VendorContactPerson()
        NewContact.VendorContactPersonModel.IsNew = True
        VendorContactVM = New VendorContactPerson(NewContact.VendorContactPersonModel, Me)
        AddHandler m_VendorContactVM.SaveButtonPressed, AddressOf OnContactPopupClosed
        AddHandler m_VendorContactVM.CancelButtonPressed, AddressOf OnCancelContactPopup
        VendorContactVM.IsPrimaryContactEnabled = IIf(IsPrimaryCount > 0, False, True)
        VendorContactVM.MessageBoxVM = MessageBoxVM
        VendorContactVM.PageIsDirty = False
        VendorContactVM.AppPermissionCode = AppFunctionCodeType.VendorContact
        VendorContactVM.ShowPopup = True
    End Sub
    ''' <summary>
    ''' After the popup's Save, the edited view model replaces the matching entry in place, at the
    ''' same index. Existing contacts match on PersonID and new ones on TempIDForNew. When nothing
    ''' matches, the collection is left unchanged here. VendorContacts is validated either way.
    ''' </summary>
    Private Sub OnContactPopupClosed()
        If VendorContactVM.VendorContactPersonModel IsNot Nothing Then
            If Not VendorContactVM.VendorContactPersonModel.IsNew Then
                Dim ExistingContact = (From x In VendorContacts
                                       Where x.PersonID = VendorContactVM.VendorContactPersonModel.PersonID).FirstOrDefault
                If ExistingContact IsNot Nothing Then
                    Dim index = VendorContacts.IndexOf(ExistingContact)
                    VendorContacts(index) = VendorContactVM

                End If
            Else
                Dim ExistingContact = (From x In VendorContacts
                                       Where x.TempIDForNew = VendorContactVM.VendorContactPersonModel.TempIDForNew).FirstOrDefault
                If ExistingContact IsNot Nothing Then
                    Dim index = VendorContacts.IndexOf(ExistingContact)
                    VendorContacts(index) = VendorContactVM

                End If

            End If
        End If
        Me.Validate("VendorContacts")
    End Sub
    Private Sub OnCancelContactPopup()
        ' Cancel only raises a change on VendorContacts so bindings refresh.
        RaisePropertyChanged("VendorContacts")
    End Sub

    Private Sub OnEditContact(NavigateTo As Object)
        ' Opens the popup on the selected contact, so SelectedContact must be non-null. The Temp
        ' fields receive the contact's current name, title, email, phone and primary flag.
        VendorContactVM = New VendorContactPerson(Me.SelectedContact.VendorContactPersonModel, Me)
        AddHandler m_VendorContactVM.SaveButtonPressed, AddressOf OnContactPopupClosed
        AddHandler m_VendorContactVM.CancelButtonPressed, AddressOf OnCancelContactPopup
        VendorContactVM.MessageBoxVM = MessageBoxVM
        VendorContactVM.ShowPopup = True
        VendorContactVM.TempFirstName = Me.SelectedContact.FirstName
        VendorContactVM.TempLastName = Me.SelectedContact.LastName
        VendorContactVM.TempTitle = Me.SelectedContact.Title
        VendorContactVM.TempEmailAddress = Me.SelectedContact.EmailAddress
        VendorContactVM.TempPhone = Me.SelectedContact.Phone
        VendorContactVM.TempIsPrimary = Me.SelectedContact.IsPrimaryContact
        ' The check box is enabled for the contact that is already primary, and disabled when
        ' another contact holds the single primary flag. When two or more other contacts are
        ' primary, it keeps the view model's own default.
        If Me.SelectedContact.IsPrimaryContact.Equals(True) Then
            VendorContactVM.IsPrimaryContactEnabled = True
        ElseIf IsPrimaryCount = 1 Then
            VendorContactVM.IsPrimaryContactEnabled = False
        End If

        VendorContactVM.MessageBoxVM = MessageBoxVM
        VendorContactVM.PageIsDirty = False
        VendorContactVM.AppPermissionCode = AppFunctionCodeType.VendorContact
        VendorContactVM.ShowPopup = True
    End Sub

    Private Sub OnRemoveContact(NavigateTo As Object)
        ' SelectedContact is passed along as the message box state, but the callback removes
        ' whatever SelectedContact is at the moment it runs.
        ShowMessageBox(StringTable.VendorParent.PromptMessages.DeleteParentContactConfirmation,
                       "Remove Vendor Parent Contact", MessageBoxButton.OkCancel, MessageBoxImage.Information,
                       SelectedContact, AddressOf OnMessageBoxRemoveContact, False, False)
    End Sub

    Public Sub OnMessageBoxRemoveContact(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' A null argument, or any result other than Ok, leaves the contacts unchanged.
        If Param Is Nothing Then Return
        If Param.Result = MessageBoxResult.Ok Then
            m_VendorContacts.Remove(Me.SelectedContact)
            PageIsDirty = True
        End If
    End Sub

    'Owner

    Private Sub OnOwnerPopup(NavigateTo As Object)
        ' Opens a new owner popup parented to this vendor. m_IsNew is set to True before it shows,
        ' and Save and Cancel are routed to OnOwnerPopupClosed and OnCancelOwnerPopup.
        VendorOwnerVM = New VendorOwner(Me)
        VendorOwnerVM.MessageBoxVM = MessageBoxVM
        m_IsNew = True
        VendorOwnerVM.ShowPopup = True
        AddHandler VendorOwnerVM.SaveButtonPressed, AddressOf OnOwnerPopupClosed
        AddHandler VendorOwnerVM.CancelButtonPressed, AddressOf OnCancelOwnerPopup
    End Sub


    ''' <summary>A new corporation may be added with update access to corporations on an editable page.</summary>
    Private Function CanNavToVendorParent() As Boolean
        ' The second argument is Not PageIsReadOnly, so a read-only page passes False here, while
        ' the other permission checks in this class pass True.
        Return SecurityManager.HasUpdateAccess(Model.SecurityPermission.VENDOR_PARENT_UPDATE, Not PageIsReadOnly)
    End Function

    ''' <summary>The selected corporation may be opened once one (other than 0) is selected.</summary>
    Private Function CanNavToEditVendorParent() As Boolean
        ' Both Nothing and 0 fail the test, because GetValueOrDefault turns Nothing into 0.
        Return SelectedVendorParent.GetValueOrDefault() <> 0 AndAlso SecurityManager.HasAccess(Model.SecurityPermission.VENDOR_PARENT_UPDATE)
    End Function

    ''' <summary>The corporation's existing vendors may be listed once a corporation is selected.</summary>
    Private Function CanNavToExistingCorporationsPopup() As Boolean
        ' A corporation alone is not enough: the physical address view model must exist and have a
        ' state selected.
        Return SelectedVendorParent.HasValue AndAlso m_PhysicalAddressVM IsNot Nothing AndAlso m_PhysicalAddressVM.State IsNot Nothing
    End Function

    ''' <summary>Sunday's hours may be copied to the other days on an editable page.</summary>
    Private Function OnCopySundayHoursOfOperation() As Boolean
        Return Not PageIsReadOnly AndAlso SundayHoursOfOperation IsNot Nothing
    End Function

    ''' <summary>Monday's hours may be copied to the other days on an editable page.</summary>
    Private Function OnCopyMondayHoursOfOperation() As Boolean
        Return Not PageIsReadOnly AndAlso MondayHoursOfOperation IsNot Nothing
    End Function

    ''' <summary>The copy buttons may be shown or hidden on an editable page.</summary>
    Private ReadOnly Property CanChangeIsCopyVisible As Boolean
        Get
            Return Not PageIsReadOnly
        End Get
    End Property

End Class
