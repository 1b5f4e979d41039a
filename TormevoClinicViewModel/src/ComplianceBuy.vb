''' <summary>
''' Screen of one compliance buy (an undercover purchase at a vendor with a mock participant's
''' food instruments): the mock participant, the food instruments used with their receipt
''' amounts, the assessment; saved and completed through the model.
''' </summary>
Public Class ComplianceBuy
    Inherits ViewModelBase

    ''' <summary>A new compliance buy at the current vendor.</summary>
    Public Sub New()
        ' Delegates to the main constructor with no ID and no investigation context, so the result
        ' is a new buy for VendorShell.CurrentVendor.
        Me.New(Nothing, False)
    End Sub

    ''' <summary>
    ''' Shows the compliance buy of that ID (a new one when Nothing); FromInvestigation tells
    ''' whether it was opened from the investigation it belongs to.
    ''' </summary>
    Public Sub New(ByVal ComplianceBuyID As Integer?, ByVal FromInvestigation As Boolean)
        Me.ComplianceBuyID = ComplianceBuyID
        Me.FromInvestigation = FromInvestigation
        Vendor = VendorShell.CurrentVendor
        ' The model is looked up only when an ID is given; a lookup that returns Nothing falls
        ' through to the new-buy branch below, just as a missing ID does.
        If ComplianceBuyID.HasValue Then ComplianceBuyModel = Model.ComplianceBuy.GetComplianceBuy(ComplianceBuyID.Value)
        If ComplianceBuyModel Is Nothing Then
            ' A new buy is dated today with an empty detail list, and it is tied to the vendor and
            ' that vendor's existing open investigation only when a current vendor exists.
            ComplianceBuyModel = New Model.ComplianceBuy With {.BuyDate = Model.TormevoDate.Today, .ComplianceBuyDetails = New List(Of Model.ComplianceBuyDetail)}
            If Vendor IsNot Nothing Then
                ComplianceBuyModel.VendorID = Vendor.ID
                Dim investigation = Model.Investigation.GetExistingOpenInvestigation(Vendor.ID)
                If investigation IsNot Nothing Then ComplianceBuyModel.InvestigationID = investigation.ID
            End If
        End If
        ' Details is a copy of the model's list, and a Nothing list gives an empty collection;
        ' edits to Details reach the model only when Save assigns Details.ToList() back.
        Details = New ObservableCollection(Of Model.ComplianceBuyDetail)(If(ComplianceBuyModel.ComplianceBuyDetails, New List(Of Model.ComplianceBuyDetail)))
        MockParticipants = Model.ComplianceBuy.GetAvailableMockParticipants(ComplianceBuyModel.VendorID, True, False, Nothing, Nothing)
        If ComplianceBuyModel.MockParticipantID.HasValue Then
            ' Sets the backing field rather than the property, because the property setter would
            ' clear Details, reload the list and mark the page dirty, wiping the loaded food
            ' instruments.
            m_SelectedMockParticipant = MockParticipants.FirstOrDefault(Function(m) m.ID = ComplianceBuyModel.MockParticipantID.Value)
            If m_SelectedMockParticipant Is Nothing Then
                ' A participant already recorded on the buy may be absent from the available list,
                ' so it is looked up among all compliance buy participants and added to keep the
                ' selection visible.
                m_SelectedMockParticipant = Model.MockParticipant.GetComplianceBuyParticipants().FirstOrDefault(Function(m) m.ID = ComplianceBuyModel.MockParticipantID.Value)
                If m_SelectedMockParticipant IsNot Nothing Then MockParticipants.Add(m_SelectedMockParticipant)
            End If
            ' Runs after Details is filled, so instruments already on the buy are left out of the
            ' available list.
            LoadAvailableFoodInstruments()
        End If
        ' Resets the flag so a freshly opened screen does not count as changed.
        PageIsDirty = False
    End Sub

    ''' <summary>The compliance buy shown; Nothing for a new one.</summary>
    Public Property ComplianceBuyID As Integer?

    ''' <summary>True when opened from the investigation the compliance buy belongs to.</summary>
    Public Property FromInvestigation As Boolean

    Public Property Vendor As Model.Vendor

    Public Property ComplianceBuyModel As Model.ComplianceBuy

    Public ReadOnly Property IsCompleted As Boolean
        Get
            ' A buy counts as completed once a completing user is recorded; after that every
            ' command below reports it cannot execute.
            Return ComplianceBuyModel.CompletedByAppUserID.HasValue
        End Get
    End Property

    Public Property BuyDate As Date
        Get
            Return ComplianceBuyModel.BuyDate
        End Get
        Set(value As Date)
            ComplianceBuyModel.BuyDate = value
            PageIsDirty = True
            ClearValidationErrors("BuyDate")
            RaisePropertyChanged("BuyDate")
        End Set
    End Property

    ''' <summary>The mock participants with food instruments used at the vendor and not yet in a compliance buy.</summary>
    Public Property MockParticipants As List(Of Model.MockParticipant)

    Private m_SelectedMockParticipant As Model.MockParticipant
    Public Property SelectedMockParticipant As Model.MockParticipant
        Get
            Return m_SelectedMockParticipant
        End Get
        Set(value As Model.MockParticipant)
            m_SelectedMockParticipant = value
            ComplianceBuyModel.MockParticipantID = If(value Is Nothing, CType(Nothing, Integer?), value.ID)
            ' Details are cleared because food instruments belong to one participant, and the
            ' available list is then rebuilt for the new one (empty when the value is Nothing).
            Details.Clear()
            LoadAvailableFoodInstruments()
            PageIsDirty = True
            RaisePropertyChanged("SelectedMockParticipant")
        End Set
    End Property

    Private m_AvailableFoodInstruments As ObservableCollection(Of Model.ComplianceBuyDetail)
    ''' <summary>The mock participant's food instruments used at the vendor that the buy can take.</summary>
    Public Property AvailableFoodInstruments As ObservableCollection(Of Model.ComplianceBuyDetail)
        Get
            Return m_AvailableFoodInstruments
        End Get
        Set(value As ObservableCollection(Of Model.ComplianceBuyDetail))
            m_AvailableFoodInstruments = value
            RaisePropertyChanged("AvailableFoodInstruments")
        End Set
    End Property

    Public Property SelectedAvailableFoodInstrument As Model.ComplianceBuyDetail

    ''' <summary>The food instruments of the buy, with their receipt totals.</summary>
    Public Property Details As ObservableCollection(Of Model.ComplianceBuyDetail)

    Public Property SelectedDetail As Model.ComplianceBuyDetail

    Public ReadOnly Property ComplianceBuyAssessments As IList(Of Lookup.ComplianceBuyAssessment)
        Get
            Return ConfigurationVM.ComplianceBuyAssessments
        End Get
    End Property

    Public Property SelectedAssessment As Lookup.ComplianceBuyAssessment
        Get
            ' The lookup entry is matched by ID because the model holds its own assessment object;
            ' this returns Nothing when no assessment is set or the ID is not in the lookup list.
            If ComplianceBuyModel.ComplianceBuyAssessment Is Nothing Then Return Nothing
            Return ComplianceBuyAssessments.FirstOrDefault(Function(a) a.ID = ComplianceBuyModel.ComplianceBuyAssessment.ID)
        End Get
        Set(value As Lookup.ComplianceBuyAssessment)
            ' A Nothing value clears the model's assessment.
            ComplianceBuyModel.ComplianceBuyAssessment = value?.ComplianceBuyAssessmentModel
            PageIsDirty = True
            ClearValidationErrors("SelectedAssessment")
            RaisePropertyChanged("SelectedAssessment")
        End Set
    End Property

    Public ReadOnly Property AddFoodInstrumentCommand As System.Windows.Input.ICommand
        Get
            ' Each read builds a new RelayCommand; adding and removing are disabled once the buy
            ' is completed.
            Return New RelayCommand(AddressOf OnAddFoodInstrument, Function() Not IsCompleted)
        End Get
    End Property

    Public ReadOnly Property RemoveFoodInstrumentCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveFoodInstrument, Function() Not IsCompleted)
        End Get
    End Property

    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            ' Save and Complete differ only in the flag passed to Save, and both also need a
            ' current vendor.
            Return New RelayCommand(Sub(param) Save(False), Function() Not IsCompleted AndAlso Vendor IsNot Nothing)
        End Get
    End Property

    ''' <summary>Completes the buy with its assessment; a completed buy can't be changed.</summary>
    Public ReadOnly Property CompleteCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(param) Save(True), Function() Not IsCompleted AndAlso Vendor IsNot Nothing)
        End Get
    End Property

    ''' <summary>The popup searching the mock participant's food instruments used at the vendor, to add to the buy.</summary>
    Public Property AddItemsPopup As ComplianceBuyAddItemsPopup

    Public ReadOnly Property AddItemsCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddItems, Function() Not IsCompleted AndAlso Vendor IsNot Nothing)
        End Get
    End Property

    Private Sub OnAddItems(ByVal param As Object)
        ' The popup opens on the buy's current mock participant, which may be Nothing.
        AddItemsPopup = New ComplianceBuyAddItemsPopup(ComplianceBuyAddItemsPopup.ComplianceBuyAddItemsPopupModeEnum.FoodInstruments, Nothing, ComplianceBuyModel.MockParticipantID)
        ' When the popup reports missing mock participant data, it is not shown and no close
        ' handler is attached.
        If AddItemsPopup.InformedHasMissingMockParticipantData() Then Return
        AddHandler AddItemsPopup.PopupClosed, AddressOf OnItemsAdded
        AddItemsPopup.ShowPopup = True
        RaisePropertyChanged("AddItemsPopup")
    End Sub

    ''' <summary>The ticked food instruments join the buy with their receipt totals (of the popup's mock participant).</summary>
    Private Sub OnItemsAdded(ByVal value As Object)
        ' The popup may end on a different participant, for example selected 7 and popup 9;
        ' switching through the property setter empties Details and reloads participant 9's
        ' instruments before the ticked ones are moved.
        Dim _ParticipantID As Integer = AddItemsPopup.MockParticipant.ID
        If SelectedMockParticipant Is Nothing OrElse SelectedMockParticipant.ID <> _ParticipantID Then
            ' If that participant is not in MockParticipants, the selection becomes Nothing, the
            ' available list is empty and every ticked item is skipped.
            SelectedMockParticipant = MockParticipants.FirstOrDefault(Function(m) m.ID = _ParticipantID)
        End If
        For Each _Item In AddItemsPopup.Items.Where(Function(_I) _I.IsSelected)
            ' Ticked items are matched to the available list by FoodInstrumentID, so items not in
            ' it, such as ones already in Details, are skipped.
            Dim _Detail = AvailableFoodInstruments.FirstOrDefault(Function(a) a.FoodInstrumentID = _Item.FoodInstrumentID)
            If _Detail Is Nothing Then Continue For
            ' A missing receipt amount becomes 0, which Save then rejects.
            _Detail.ReceiptTotalAmount = _Item.ReceiptTotalAmount.GetValueOrDefault()
            OnAddFoodInstrument(_Detail)
        Next
    End Sub

    Private Sub LoadAvailableFoodInstruments()
        If SelectedMockParticipant Is Nothing Then
            AvailableFoodInstruments = New ObservableCollection(Of Model.ComplianceBuyDetail)
        Else
            ' The available list is the model's instruments for the vendor and participant minus
            ' those already in Details; for example, if the model returns A, B and C and Details
            ' holds B, the list is A and C.
            AvailableFoodInstruments = New ObservableCollection(Of Model.ComplianceBuyDetail)(
                Model.ComplianceBuy.GetAvailableFoodInstruments(ComplianceBuyModel.VendorID, SelectedMockParticipant.ID, Nothing, Nothing).
                    Where(Function(a) Not Details.Any(Function(d) d.FoodInstrumentID = a.FoodInstrumentID)))
        End If
    End Sub

    Private Sub OnAddFoodInstrument(ByVal param As Object)
        ' Uses the detail passed in by OnItemsAdded, otherwise the selected available one; it does
        ' nothing when both are Nothing.
        Dim item = If(TryCast(param, Model.ComplianceBuyDetail), SelectedAvailableFoodInstrument)
        If item Is Nothing Then Return
        ' The same object moves between the two lists, so its receipt amount travels with it.
        AvailableFoodInstruments.Remove(item)
        Details.Add(item)
        PageIsDirty = True
    End Sub

    Private Sub OnRemoveFoodInstrument(ByVal param As Object)
        Dim item = If(TryCast(param, Model.ComplianceBuyDetail), SelectedDetail)
        If item Is Nothing Then Return
        Details.Remove(item)
        ' The removed detail goes back to the available list so it can be re-added without a
        ' reload.
        AvailableFoodInstruments.Add(item)
        PageIsDirty = True
    End Sub

    ''' <summary>Stores the buy with its food instruments; Complete also closes it with the user and time.</summary>
    Private Sub Save(ByVal Complete As Boolean)
        ClearAllValidationErrors()
        ' Only the dates are compared, so today passes and tomorrow fails.
        If BuyDate.Date > Model.TormevoDate.Today Then
            AddValidationError("BuyDate", StringTable.ComplianceBuy.ValidationErrorMessages.PurchaseDate, MessageType.Erratum)
        End If
        For Each detail In Details
            ' Each detail with a zero or negative receipt total adds its own error naming the
            ' instrument's serial number.
            If detail.ReceiptTotalAmount <= 0 Then
                AddValidationError("Details", String.Format(StringTable.ComplianceBuy.ValidationErrorMessages.FIReceiptAmountMustBeGreaterThanZero, detail.FoodInstrument?.SerialNumber), MessageType.Erratum)
            End If
        Next
        ' The assessment is required only when completing; a plain save may leave it empty.
        If Complete AndAlso SelectedAssessment Is Nothing Then
            AddValidationError("SelectedAssessment", StringTable.ComplianceBuy.ValidationErrorMessages.ComplianceBuyAssessment, MessageType.Erratum)
        End If
        ' All checks run before this return, so the summary shows every error at once.
        If Not IsValid Then
            IsValidationErrorSummaryVisible = True
            Return
        End If
        ' A model ID of 0 before saving selects the create message rather than the save message.
        Dim isNew = ComplianceBuyModel.ID = 0
        ComplianceBuyModel.ComplianceBuyDetails = Details.ToList()
        If Complete Then
            ' The completion date and user are stamped before the model save, so they are stored
            ' in the same save.
            ComplianceBuyModel.CompletedDate = Model.TormevoDateTime.Now
            ComplianceBuyModel.CompletedByAppUserID = Model.AppUser.LoggedInUserID
        End If
        ComplianceBuyModel.Save()
        ' The ID is read back from the model after Save, so a newly created buy now reports its
        ' ID.
        ComplianceBuyID = ComplianceBuyModel.ID
        PageIsDirty = False
        RaisePropertyChanged("ComplianceBuyID")
        ' Raising IsCompleted lets bindings show the buy as completed.
        RaisePropertyChanged("IsCompleted")
        PostStatusMessage(If(isNew, StringTable.ComplianceBuy.InformationalMessages.ComplianceBuyCreateConfirmation, StringTable.ComplianceBuy.InformationalMessages.ComplianceBuySaveConfirmation))
        If Complete Then
            ' Only completing refreshes the vendor shell, and it navigates back only when the
            ' screen was opened from the investigation.
            VendorShell.RefreshVendor()
            If FromInvestigation Then VendorShell.NavigateBack(Nothing)
        End If
    End Sub

End Class
