' Handles the commands of the vendor page and the popups it opens. These cover owner entry with a
' duplicate-person check, owner removal, authorized states, approving or choosing an existing
' corporation, store and ownership type changes, navigation to vendor parent pages, copying hours
' of operation across days, and supplier popups. Most commands build a popup view model, set
' ShowPopup to True and attach handlers from this class to its buttons; those handlers write the
' result back into the vendor's collections and set PageIsDirty. VendorOwnerVM is shared working
' state: it is created by OnEditVendorOwner, read by the owner save and duplicate handlers, and
' set back to Nothing once a choice is final.
Imports Tormevo.Framework.Security

Partial Public Class Vendor
    Inherits ViewModelBase

    ''' <summary>
    ''' Runs when Save is pressed in the owner popup. The duplicate search runs only for a brand-new
    ''' owner (IsNew and ID 0). If matches are found, the save moves to OnDuplicateOwnerClosed and
    ''' VendorOwnerVM is kept, because that handler still reads its PercentOwned. Otherwise the
    ''' owner is saved at once and the working copy is dropped. Validation runs in both branches, so
    ''' in the duplicate branch it runs before the user has chosen.
    ''' </summary>
    Private Sub OnOwnerPopupClosed()
        ' Starts empty so that, when an existing owner is edited, the count below is zero and the
        ' duplicate popup is skipped.
        Dim _Owners As New List(Of Model.DuplicateOwner)

        If (VendorOwnerVM.IsNew) AndAlso
            (VendorOwnerVM.ID = 0) Then

            _Owners = Model.VendorOwner.FindDuplicates(VendorOwnerVM.FirstName, VendorOwnerVM.LastName)
        End If


        If _Owners.Count > 0 Then
            ' A fresh popup is built for each check and given the page's message box so its
            ' prompts appear on this page.
            VendorDuplicateOwnerFoundVM = New VendorDuplicateOwnerFound(_Owners)
            VendorDuplicateOwnerFoundVM.MessageBoxVM = Me.MessageBoxVM
            AddHandler VendorDuplicateOwnerFoundVM.PopupClosed, AddressOf OnDuplicateOwnerClosed
            VendorDuplicateOwnerFoundVM.ShowPopup = True
        Else
            SaveOwner()
            Me.PageIsDirty = True
            VendorOwnerVM = Nothing
        End If

        Validate("VendorOwners")


    End Sub

    ''' <summary>
    ''' Acts on the choice made in the duplicate popup. Cancel leaves the list unchanged.
    ''' ContinueWithSelection saves the typed owner as a new one. UseSelected loads the chosen
    ''' existing owner and keeps the typed ownership percent. Whatever the choice, including Cancel,
    ''' the total is recomputed, the page is marked dirty and VendorOwnerVM is cleared.
    ''' </summary>
    Private Sub OnDuplicateOwnerClosed()
        Dim _Count As Integer
        Dim _Owner As Model.VendorOwner

        Select Case VendorDuplicateOwnerFoundVM.PopupResult
            Case VendorDuplicateOwnerFound.PopupSelectionMade.Cancel
                Exit Select

            Case VendorDuplicateOwnerFound.PopupSelectionMade.ContinueWithSelection
                SaveOwner()
                PostStatusMessage(String.Format(StringTable.VendorParentOwner.InformationalMessages.SaveSuccess, Me.Name))

                Validate("VendorOwners")
                Exit Select


            Case VendorDuplicateOwnerFound.PopupSelectionMade.UseSelected
                ' Matches by ID against the owners already listed, so the same existing person
                ' cannot be added twice.
                Dim _OwnerExists As Boolean = (From _Item In VendorOwners Where _Item.ID = VendorDuplicateOwnerFoundVM.SelectedOwner.ID).Count > 0
                If Not _OwnerExists Then
                    ' Read before VendorOwnerVM is replaced on the next line, because the new
                    ' instance would not carry the percent the user typed.
                    Dim _PrevOwnerVendorPercent As Integer? = VendorOwnerVM.PercentOwned
                    VendorOwnerVM = New VendorOwner(Me)
                    _Owner = Model.VendorOwner.GetOwner(VendorDuplicateOwnerFoundVM.SelectedOwner.ID)
                    VendorOwnerVM.ID = _Owner.ID
                    VendorOwnerVM.EmailAddress = _Owner.Person.EmailAddress
                    VendorOwnerVM.FirstName = _Owner.Person.FirstName
                    ' Marks the row as an existing record, so a later edit of it skips the
                    ' duplicate search in OnOwnerPopupClosed.
                    VendorOwnerVM.IsNew = False
                    VendorOwnerVM.LastName = _Owner.Person.LastName
                    VendorOwnerVM.PercentOwned = _PrevOwnerVendorPercent
                    VendorOwnerVM.PersonID = _Owner.PersonID
                    VendorOwnerVM.PhoneID = _Owner.PhoneID
                    VendorOwnerVM.PhoneNumber = _Owner.Phone.Number
                    VendorOwnerVM.ResidentialAddress = New AddressControlVM(_Owner.Address, AddressType.Residential, False)
                    VendorOwners.Add(VendorOwnerVM)
                Else
                    ' Passes Nothing as the parameter, so OnMessageBoxRemoveOwner skips its
                    ' removal branch and only runs its empty-list check.
                    ShowMessageBox(StringTable.Vendor.Owner.OwnerExists, "Existing Vendor", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, AddressOf OnMessageBoxRemoveOwner, False, False)
                End If

                Validate("VendorOwners")

        End Select

        ' Sums the percent of every remaining owner into the display total; for example, owners at
        ' 60 and 40 give "100%".
        For Each _O In VendorOwners
            _Count += _O.PercentOwned
        Next
        TotalPercentOwned = _Count.ToString & "%"
        RaisePropertyChanged("TotalPercentOwned")

        Me.PageIsDirty = True

        VendorOwnerVM = Nothing

    End Sub

    ''' <summary>
    ''' A new owner (ID 0 and IsNew) is added to the list as the popup instance itself, and IsNew is
    ''' cleared so a second save does not add it again. Any other owner has its edited values copied
    ''' into SelectedOwner. That branch depends on SelectedOwner still being the row that
    ''' OnEditVendorOwner copied from.
    ''' </summary>
    Private Sub SaveOwner()
        If VendorOwnerVM.ID = 0 AndAlso
           VendorOwnerVM.IsNew Then

            VendorOwners.Add(VendorOwnerVM)
            VendorOwnerVM.IsNew = False
        Else
            SelectedOwner.Copy(VendorOwnerVM)
        End If

        Me.PageIsDirty = True
        RaisePropertyChanged("VendorOwners")
    End Sub

    ''' <summary>
    ''' Drops the working copy without touching the listed owner, since edits were made on a copy.
    ''' Raising VendorOwners refreshes the bound list.
    ''' </summary>
    Private Sub OnCancelOwnerPopup()
        RaisePropertyChanged("VendorOwners")
        VendorOwnerVM = Nothing
    End Sub

    ''' <summary>
    ''' Opens the owner popup on a copy of SelectedOwner, so Cancel can discard changes. The dirty
    ''' flags are reset after Copy so the popup opens clean whatever copying set. The address takes
    ''' its read-only state from the popup after the permission code is assigned.
    ''' </summary>
    Private Sub OnEditVendorOwner(ByVal NavigateTo As Object)
        m_IsNew = False

        VendorOwnerVM = New VendorOwner(Me)
        VendorOwnerVM.Copy(SelectedOwner)
        VendorOwnerVM.ResidentialAddress.IsRequired = False
        VendorOwnerVM.ResidentialAddress.PageIsDirty = False
        VendorOwnerVM.MessageBoxVM = Me.MessageBoxVM
        VendorOwnerVM.PageIsDirty = False
        VendorOwnerVM.AppPermissionCode = Model.SecurityPermission.VENDOR_PARENT_UPDATE
        VendorOwnerVM.ResidentialAddress.PageIsReadOnly = VendorOwnerVM.PageIsReadOnly
        VendorOwnerVM.ShowPopup = True
        ' Handlers are attached to this new instance; the Save path goes through the duplicate
        ' check before anything is written back.
        AddHandler VendorOwnerVM.SaveButtonPressed, AddressOf OnOwnerPopupClosed
        AddHandler VendorOwnerVM.CancelButtonPressed, AddressOf OnCancelOwnerPopup
    End Sub

    ''' <summary>
    ''' Opens the authorized-states popup with the current state links, the vendor's enabled flag
    ''' and the state of the physical address. The physical address must already have a State, or
    ''' reading its ID fails.
    ''' </summary>
    Private Sub OnAuthorizedStatesPopup(NavigateTo As Object)
        Dim VendorStateID = m_PhysicalAddressVM.State.ID
        AuthorizedStates = New AuthorizedStates(m_VendorOperationToStates, IsVendorEnabled, VendorStateID)
        AuthorizedStates.AppPermissionCode = Model.SecurityPermission.VENDOR_UPDATE
        AuthorizedStates.MessageBoxVM = MessageBoxVM
        AuthorizedStates.ShowPopup = True
        AddHandler AuthorizedStates.OKButtonPressed, AddressOf OnAuthorizedStatesPopupClosed
        AddHandler AuthorizedStates.CancelButtonPressed, AddressOf OnCancelAuthorizedStatesPopup
        RaisePropertyChanged("AuthorizedStates")
    End Sub

    ''' <summary>
    ''' Replaces the whole set of state links instead of merging. The list is cleared and rebuilt
    ''' from the selection, each item cast to Model.Lookup.State and linked to the current vendor
    ''' operation's ID. An empty selection leaves no links. An item of any other type throws
    ''' InvalidCastException.
    ''' </summary>
    Private Sub OnAuthorizedStatesPopupClosed(ByVal SelectedStates As System.Collections.ObjectModel.ObservableCollection(Of Object))
        Dim _State As Object
        Dim _VendorOperationToState As Model.VendorOperationToState

        m_VendorOperationToStates.Clear()

        For Each _State In SelectedStates
            _VendorOperationToState = New Model.VendorOperationToState
            _VendorOperationToState.StateID = CType(_State, Model.Lookup.State).ID
            _VendorOperationToState.VendorOperationID = m_VendorOperationModel.ID
            m_VendorOperationToStates.Add(_VendorOperationToState)
        Next

        PageIsDirty = True
    End Sub

    Private Sub OnCancelAuthorizedStatesPopup()

    End Sub

    ''' <summary>
    ''' Opens the list of existing corporations for the selected vendor parent. SelectedVendorParent
    ''' must have a value, since reading Value of an empty nullable throws
    ''' InvalidOperationException.
    ''' </summary>
    Private Sub OnExistingCorporationsPopup(NavigateTo As Object)
        Dim _StateID = m_PhysicalAddressVM.State.ID
        Dim VendorParentID = SelectedVendorParent.Value

        VendorExistingCorporationsPopup = New VendorExistingCorporationsPopup(VendorParentID)
        VendorExistingCorporationsPopup.AppPermissionCode = Model.SecurityPermission.VENDOR_PARENT_UPDATE
        VendorExistingCorporationsPopup.MessageBoxVM = MessageBoxVM
        VendorExistingCorporationsPopup.ShowPopup = True
        AddHandler VendorExistingCorporationsPopup.ApproveButtonPressed, AddressOf OnApproveExistingVendorParent
        AddHandler VendorExistingCorporationsPopup.SelectButtonPressed, AddressOf OnSelectExistingVendorParent
        AddHandler VendorExistingCorporationsPopup.CancelButtonPressed, AddressOf OnCancelExistingCorporationsPopup
        RaisePropertyChanged("VendorExistingCorporationsPopup")
    End Sub

    Private Sub OnCancelExistingCorporationsPopup()

    End Sub

    ''' <summary>
    ''' Approves a corporation picked in the popup. It is saved as approved before unapproved,
    ''' unassociated parents are deleted, and the parent list is reloaded after that delete so it
    ''' reflects the purge. The vendor shell is refreshed only when the saved vendor already points
    ''' at this parent. Single throws unless exactly one loaded parent has this ID.
    ''' </summary>
    Private Sub OnApproveExistingVendorParent(VendorParentID As Integer)
        Dim _VendorParent = (From _Item In VendorParents Where _Item.ID = VendorParentID).Single
        _VendorParent.IsApproved = True
        _VendorParent.Save()

        Model.VendorParent.DeleteUnapprovedAndUnassociatedVendorParents()

        VendorShell.CurrentVendor.VendorParent = _VendorParent

        If m_VendorModel.VendorParentID = VendorParentID Then
            VendorShell.RefreshVendor()
        End If

        VendorParents = Model.VendorParent.GetVendorParentAllWithUnapproved().ToList

        VendorParentApproved = True

        RaisePropertyChanged("VendorParentsFiltered")

        PostStatusMessage(StringTable.VendorParent.InformationalMessages.CorporationApproved)

        ' Reuses the select handler, so the approved parent becomes the selection and the dirty
        ' check runs the same way.
        OnSelectExistingVendorParent(VendorParentID)
    End Sub

    ''' <summary>
    ''' Marks the page dirty only when the choice differs from the parent stored on the vendor
    ''' model; reselecting the saved parent leaves it clean.
    ''' </summary>
    Private Sub OnSelectExistingVendorParent(VendorParentID As Integer)
        SelectedVendorParent = VendorParentID

        If m_VendorModel.VendorParentID <> VendorParentID Then
            PageIsDirty = True
        End If
    End Sub

    ''' <summary>
    ''' SNAP ID is required for every store type except one whose TIPCode is "P"; with no store type
    ''' chosen it is also required.
    ''' </summary>
    Private Sub OnStoreTypeChanged()
        If StoreType Is Nothing OrElse StoreType.TIPCode <> "P" Then
            m_IsSnapIDRequired = True
        Else
            m_IsSnapIDRequired = False
        End If

        RaisePropertyChanged("IsSnapIDRequired", "SNAPID")
    End Sub

    ''' <summary>
    ''' The owner list is not required when no ownership type is chosen or the type is corporate,
    ''' and is required otherwise. The True set first is always overwritten by one of the branches.
    ''' </summary>
    Private Sub OnOwnerTypeChanged()
        IsVendorOwnerRequired = True
        If OwnershipType Is Nothing OrElse OwnershipType.IsCorporate = True Then
            IsVendorOwnerRequired = False
        Else
            IsVendorOwnerRequired = True
        End If
        RaisePropertyChanged("IsVendorOwnerRequired", "OwnershipType", "VendorParentApproved", "VendorParentNotApproved")
    End Sub

    ''' <summary>
    ''' Reloads the page's values once the bank information popup closes.
    ''' </summary>
    Private Sub OnVendorBankInfoPopupClosed()
        SetValues()
    End Sub

    Private Sub OnCancelVendorBankInfoPopup()

    End Sub

    ''' <summary>
    ''' Asks for confirmation first, passing SelectedOwner as the parameter. That non-null parameter
    ''' is what lets OnMessageBoxRemoveOwner act.
    ''' </summary>
    Private Sub OnRemoveOwner(ByVal NavigateTo As Object)

        ShowMessageBox(StringTable.Vendor.Owner.OwnerDeleteConfirmation, _
           "Remove Vendor Owner", MessageBoxButton.OkCancel, MessageBoxImage.Information, _
           SelectedOwner, AddressOf OnMessageBoxRemoveOwner, False, False)
    End Sub

    ''' <summary>
    ''' Shared by the remove confirmation and the "owner exists" notice. It removes an owner only
    ''' when a parameter was passed and OK was pressed. An owner whose CreatedDate parses to the
    ''' same value as today's date is dropped outright. Any other is set inactive and moved to
    ''' InActiveVendorOwners, so the deactivation is kept instead of lost.
    ''' </summary>
    Public Sub OnMessageBoxRemoveOwner(Param As MessageBoxButtonPressedEventArgs)
        Dim _Count As Integer

        If Param.PassedParameter IsNot Nothing Then
            If Param.Result = MessageBoxResult.Ok Then
                Me.PageIsDirty = True
                If Date.Parse(SelectedOwner.CreatedDate) = Date.Parse(Model.TormevoDate.Today.Date) Then
                    VendorOwners.Remove(SelectedOwner)
                Else
                    SelectedOwner.IsActive = False
                    InActiveVendorOwners.Add(SelectedOwner)
                    VendorOwners.Remove(SelectedOwner)
                    RaisePropertyChanged()
                End If

                ' Recomputes the total from the owners left; for example, removing a 25 percent
                ' owner from 50 and 25 leaves "50%".
                _Count = 0
                For Each _Owner In VendorOwners
                    _Count += _Owner.PercentOwned
                Next
                TotalPercentOwned = _Count.ToString & "%"

            End If
        End If

        ' Runs whatever button was pressed: once no owners remain, the ownership type can be
        ' changed again.
        If VendorOwners.Count = 0 Then
            IsOwnershipTypeEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Sets the corporation add/edit flag and asks the navigation service to show a blank
    ''' VendorParent view tied to this vendor. The dirty-page prompt is skipped for this move.
    ''' </summary>
    Private Sub OnNavToVendorParent(ByVal param As Object)
        m_CorpAddEditFlag = True
        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent).Publish(New Events.NavMgrNavigationPayload() _
        With {
        .View = "VendorParent",
        .ViewModel = New VendorParent(Me),
         .IgnoreDirtyPageMessage = True
        })
    End Sub

    ''' <summary>
    ''' Opens the edit view only when a nonzero parent is selected. The parent is looked up in the
    ''' loaded list, and Single throws if that ID is not present exactly once.
    ''' </summary>
    Private Sub OnNavToEditVendorParent(ByVal param As Object)
        m_CorpAddEditFlag = True
        If SelectedVendorParent.HasValue AndAlso
            SelectedVendorParent.Value <> 0 Then

            EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent).Publish(New Events.NavMgrNavigationPayload() _
            With {
            .View = "VendorParent",
            .ViewModel = New VendorParent((From _Item In VendorParents
                                               Where _Item.ID = SelectedVendorParent.Value).Single,
                                               Me),
                .IgnoreDirtyPageMessage = True
            })

        End If
    End Sub

    ''' <summary>
    ''' Copies Sunday's start, end, 24-hour, closed and enabled settings to Monday through Saturday,
    ''' raising a change for each day so every row redraws.
    ''' </summary>
    Private Sub OnCopySundayHoursOfOperation(ByVal param As Object)

        MondayHoursOfOperation.StartTime = SundayHoursOfOperation.StartTime
        MondayHoursOfOperation.EndTime = SundayHoursOfOperation.EndTime
        MondayHoursOfOperation.TwentyFourHours = SundayHoursOfOperation.TwentyFourHours
        MondayHoursOfOperation.Closed = SundayHoursOfOperation.Closed
        MondayHoursOfOperation.HoursEnabled = SundayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("MondayHoursOfOperation")

        TuesdayHoursOfOperation.StartTime = SundayHoursOfOperation.StartTime
        TuesdayHoursOfOperation.EndTime = SundayHoursOfOperation.EndTime
        TuesdayHoursOfOperation.TwentyFourHours = SundayHoursOfOperation.TwentyFourHours
        TuesdayHoursOfOperation.Closed = SundayHoursOfOperation.Closed
        TuesdayHoursOfOperation.HoursEnabled = SundayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("TuesdayHoursOfOperation")

        WednesdayHoursOfOperation.StartTime = SundayHoursOfOperation.StartTime
        WednesdayHoursOfOperation.EndTime = SundayHoursOfOperation.EndTime
        WednesdayHoursOfOperation.TwentyFourHours = SundayHoursOfOperation.TwentyFourHours
        WednesdayHoursOfOperation.Closed = SundayHoursOfOperation.Closed
        WednesdayHoursOfOperation.HoursEnabled = SundayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("WednesdayHoursOfOperation")

        ThursdayHoursOfOperation.StartTime = SundayHoursOfOperation.StartTime
        ThursdayHoursOfOperation.EndTime = SundayHoursOfOperation.EndTime
        ThursdayHoursOfOperation.TwentyFourHours = SundayHoursOfOperation.TwentyFourHours
        ThursdayHoursOfOperation.Closed = SundayHoursOfOperation.Closed
        ThursdayHoursOfOperation.HoursEnabled = SundayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("ThursdayHoursOfOperation")

        FridayHoursOfOperation.StartTime = SundayHoursOfOperation.StartTime
        FridayHoursOfOperation.EndTime = SundayHoursOfOperation.EndTime
        FridayHoursOfOperation.TwentyFourHours = SundayHoursOfOperation.TwentyFourHours
        FridayHoursOfOperation.Closed = SundayHoursOfOperation.Closed
        FridayHoursOfOperation.HoursEnabled = SundayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("FridayHoursOfOperation")

        SaturdayHoursOfOperation.StartTime = SundayHoursOfOperation.StartTime
        SaturdayHoursOfOperation.EndTime = SundayHoursOfOperation.EndTime
        SaturdayHoursOfOperation.TwentyFourHours = SundayHoursOfOperation.TwentyFourHours
        SaturdayHoursOfOperation.Closed = SundayHoursOfOperation.Closed
        SaturdayHoursOfOperation.HoursEnabled = SundayHoursOfOperation.HoursEnabled

        RaisePropertyChanged("SaturdayHoursOfOperation")

    End Sub

    Private Sub OnChangeIsCopyVisible(ByVal param As Object)

    End Sub

    ''' <summary>
    ''' Copies Monday's settings to every other day, Sunday included, raising a change per day.
    ''' </summary>
    Private Sub OnCopyMondayHoursOfOperation(ByVal param As Object)

        TuesdayHoursOfOperation.StartTime = MondayHoursOfOperation.StartTime
        TuesdayHoursOfOperation.EndTime = MondayHoursOfOperation.EndTime
        TuesdayHoursOfOperation.TwentyFourHours = MondayHoursOfOperation.TwentyFourHours
        TuesdayHoursOfOperation.Closed = MondayHoursOfOperation.Closed
        TuesdayHoursOfOperation.HoursEnabled = MondayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("TuesdayHoursOfOperation")

        WednesdayHoursOfOperation.StartTime = MondayHoursOfOperation.StartTime
        WednesdayHoursOfOperation.EndTime = MondayHoursOfOperation.EndTime
        WednesdayHoursOfOperation.TwentyFourHours = MondayHoursOfOperation.TwentyFourHours
        WednesdayHoursOfOperation.Closed = MondayHoursOfOperation.Closed
        WednesdayHoursOfOperation.HoursEnabled = MondayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("WednesdayHoursOfOperation")

        ThursdayHoursOfOperation.StartTime = MondayHoursOfOperation.StartTime
        ThursdayHoursOfOperation.EndTime = MondayHoursOfOperation.EndTime
        ThursdayHoursOfOperation.TwentyFourHours = MondayHoursOfOperation.TwentyFourHours
        ThursdayHoursOfOperation.Closed = MondayHoursOfOperation.Closed
        ThursdayHoursOfOperation.HoursEnabled = MondayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("ThursdayHoursOfOperation")

        FridayHoursOfOperation.StartTime = MondayHoursOfOperation.StartTime
        FridayHoursOfOperation.EndTime = MondayHoursOfOperation.EndTime
        FridayHoursOfOperation.TwentyFourHours = MondayHoursOfOperation.TwentyFourHours
        FridayHoursOfOperation.Closed = MondayHoursOfOperation.Closed
        FridayHoursOfOperation.HoursEnabled = MondayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("FridayHoursOfOperation")

        SaturdayHoursOfOperation.StartTime = MondayHoursOfOperation.StartTime
        SaturdayHoursOfOperation.EndTime = MondayHoursOfOperation.EndTime
        SaturdayHoursOfOperation.TwentyFourHours = MondayHoursOfOperation.TwentyFourHours
        SaturdayHoursOfOperation.Closed = MondayHoursOfOperation.Closed
        SaturdayHoursOfOperation.HoursEnabled = MondayHoursOfOperation.HoursEnabled
        RaisePropertyChanged("SaturdayHoursOfOperation")

        SundayHoursOfOperation.StartTime = MondayHoursOfOperation.StartTime
        SundayHoursOfOperation.EndTime = MondayHoursOfOperation.EndTime
        SundayHoursOfOperation.TwentyFourHours = MondayHoursOfOperation.TwentyFourHours
        SundayHoursOfOperation.Closed = MondayHoursOfOperation.Closed
        SundayHoursOfOperation.HoursEnabled = MondayHoursOfOperation.HoursEnabled

        RaisePropertyChanged("SundayHoursOfOperation")

    End Sub

    ''' <summary>
    ''' Opens an empty formula supplier popup; no permission code is set here, unlike the edit path.
    ''' </summary>
    Private Sub OnFormulaSupplier(ByVal param As Object)
        m_IsNew = True
        FormulaSupplierPopup = New FormulaSupplier(Me, Nothing)
        FormulaSupplierPopup.ShowPopup = True
        RaisePropertyChanged("FormulaSupplierPopup")
    End Sub
    ''' <summary>
    ''' Does nothing without a selection. Otherwise it opens the popup on the selected supplier's
    ''' model and then mirrors the popup's read-only state onto its address.
    ''' </summary>
    Private Sub OnEditFormulaSupplier(ByVal param As Object)
        If SelectedFormulaSupplier IsNot Nothing Then
            FormulaSupplierPopup = New FormulaSupplier(Me, SelectedFormulaSupplier.FormulaSupplierModel)
            m_IsNew = False
            FormulaSupplierPopup.AppPermissionCode = Model.SecurityPermission.VENDOR_FORMULA_SUP_UPDATE
            FormulaSupplierPopup.Address.PageIsReadOnly = FormulaSupplierPopup.PageIsReadOnly
            FormulaSupplierPopup.ShowPopup = True
            RaisePropertyChanged("FormulaSupplierPopup")
        End If

    End Sub

    ''' <summary>
    ''' Opens an empty grocery supplier popup for a new entry and flags the next save as new.
    ''' </summary>
    Private Sub OnGrocerySupplier(ByVal param As Object)
        m_IsNew = True
        GrocerySupplierPopup = New GrocerySupplier(Me, Nothing)
        GrocerySupplierPopup.ShowPopup = True
        RaisePropertyChanged("GrocerySupplierPopup")
    End Sub
    ''' <summary>
    ''' Does nothing without a selection. Otherwise it edits the selected grocery supplier's model
    ''' under the grocery update permission, with the address following the popup's read-only state.
    ''' </summary>
    Private Sub OnEditGrocerySupplier(ByVal param As Object)
        If SelectedGrocerySupplier IsNot Nothing Then
            GrocerySupplierPopup = New GrocerySupplier(Me, SelectedGrocerySupplier.GrocerySupplierModel)
            m_IsNew = False
            GrocerySupplierPopup.AppPermissionCode = Model.SecurityPermission.VENDOR_GROCERY_SUP_UPDATE
            GrocerySupplierPopup.Address.PageIsReadOnly = GrocerySupplierPopup.PageIsReadOnly
            GrocerySupplierPopup.ShowPopup = True
            RaisePropertyChanged("GrocerySupplierPopup")
        End If

    End Sub


    ''' <summary>The authorized-states popup of the vendor's operation; set when the popup opens.</summary>
    Public Property AuthorizedStates As AuthorizedStates
        Get
            Return m_AuthorizedStates
        End Get
        Set(value As AuthorizedStates)
            m_AuthorizedStates = value
            RaisePropertyChanged("AuthorizedStates")
        End Set
    End Property

    ''' <summary>The popup listing the corporation's existing vendors; set when the popup opens.</summary>
    Public Property VendorExistingCorporationsPopup As VendorExistingCorporationsPopup
        Get
            Return m_ExistingCorporationsPopup
        End Get
        Set(value As VendorExistingCorporationsPopup)
            m_ExistingCorporationsPopup = value
            RaisePropertyChanged("VendorExistingCorporationsPopup")
        End Set
    End Property

End Class
