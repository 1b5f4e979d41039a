' Lists families whose food instruments await a delayed signature, one row per family, and lets
' the user sign or void a family's instruments. Initialize builds the rows and caches clinic-wide
' data: IDs of instruments tied to inventory or the CAP warehouse with signature pending, and the
' delayed-signature participations. Edit uses those caches to split a family's instruments,
' optionally reissues failed EBT benefits, and then opens a PrintandSign popup. Edit and Void both
' record the chosen row in ItemWithAction and subscribe RemoveDelayedItem to the void-successful
' event, which removes that row and unsubscribes.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Common.RelayCommands
Imports Tormevo.Framework.Service
Imports Tormevo.Model
Imports Tormevo.Foundation.ViewModel
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class DelayedSignatureList
    Inherits ViewModelBase

    ''' <summary>
    ''' The list is populated as soon as the view model is created.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' Loaded at the end of Initialize for the current clinic. Edit excludes these IDs from the
    ''' instruments it passes on as remaining and passes the matching instruments separately.
    ''' </summary>
    Private m_FoodInstrumentIDListAssociatedToInventory As List(Of Integer)
    Private m_FoodInstrumentIDListAssociatedToCAPWarehouse As List(Of Integer)
    ''' <summary>
    ''' Clinic-wide participation records. Edit narrows them to one family's instrument IDs before
    ''' building participations for the popup.
    ''' </summary>
    Private m_DelayedSignatureFoodInstrumentParticipations As List(Of DelayedSignatureFoodInstrumentParticipation)

#Region "Member variables"
    ''' <summary>
    ''' True while the pending action is a void and false for a signature edit. RemoveDelayedItem
    ''' uses it to pick its status message.
    ''' </summary>
    Private m_IsVoid As Boolean
    ''' <summary>
    ''' The row currently being edited or voided. RemoveDelayedItem removes it, and
    ''' EBTFoodIssuanceRetry edits it again.
    ''' </summary>
    Private ItemWithAction As DelayedSignatureHelperClass
#End Region

    Private m_DelayedList As ObservableCollection(Of DelayedSignatureHelperClass)
    Public Property DelayedList As ObservableCollection(Of DelayedSignatureHelperClass)
        Get
            Return m_DelayedList
        End Get
        Set(value As ObservableCollection(Of DelayedSignatureHelperClass))
            m_DelayedList = value
            RaisePropertyChanged("DelayedList")
        End Set
    End Property

    Private m_PrintandSignVM As PrintandSign
    Public Property PrintandSignVM As PrintandSign
        Get
            Return m_PrintandSignVM
        End Get
        Set(value As PrintandSign)
            m_PrintandSignVM = value
            RaisePropertyChanged("PrintandSignVM")
        End Set
    End Property

    Private m_IsVoidEnabled As Boolean
    Public Property IsVoidEnabled As Boolean
        Get
            ' Reports False whenever the page is read-only, whatever value was stored.
            Return m_IsVoidEnabled AndAlso Not PageIsReadOnly
        End Get
        Set(value As Boolean)
            m_IsVoidEnabled = value
            RaisePropertyChanged("IsVoidEnabled")
        End Set
    End Property

#Region "BusinessLogic"

    ''' <summary>
    ''' Can run more than once, because SignatureSaved calls it again; each call replaces
    ''' DelayedList with a fresh collection. The three cache fields are only reloaded when at least
    ''' one delayed instrument exists, because of the early exit below.
    ''' </summary>
    Private Sub Initialize()

        Me.HelpLink = Help.Delayed_Signatures_for_Food_Instrument_Issuance

        ' The message box view model is created once and reused on later calls.
        If MessageBoxVM Is Nothing Then
            MessageBoxVM = New MessageBoxVM
        End If

        DelayedList = New ObservableCollection(Of DelayedSignatureHelperClass)
        IsVoidEnabled = False
        Dim _AllDelayedSignatureFoodInstruments As List(Of FoodInstrument) = FoodIssuance.GetAllDelayedSignatureFoodInstruments
        ' With no delayed instruments the page shows an empty list with voiding disabled.
        If _AllDelayedSignatureFoodInstruments Is Nothing OrElse _AllDelayedSignatureFoodInstruments.Count = 0 Then Exit Sub

        ' Instruments without a FamilyID get no row. Each group becomes one row holding all of
        ' that family's instruments.
        Dim _FamiliesWithDelayedFIs = From _FI As FoodInstrument In _AllDelayedSignatureFoodInstruments
                                      Where _FI.FamilyID.HasValue
                                      Group By FamilyID = _FI.FamilyID
                                      Into Group
                                      Select familyId = FamilyID.Value, FIs = Group

        For Each _FamilyWithDelayedFIs In _FamiliesWithDelayedFIs
            Dim _WiCIDStr As String = Family.GetWicID(_FamilyWithDelayedFIs.familyId)
            Dim _ParentGuardian1Name As String = Family.GetParentGuardian1FullName(_FamilyWithDelayedFIs.familyId)
            ' Max over nullable dates ignores Nothing and returns Nothing only when every
            ' PrintDate is Nothing. For example, print dates {Nothing, day 3, day 5} give day 5,
            ' while all-Nothing falls back to the latest IssuedDate.
            Dim _PrintDate As Date? = _FamilyWithDelayedFIs.FIs.Max(Function(e) e.PrintDate)
            If _PrintDate Is Nothing Then
                _PrintDate = _FamilyWithDelayedFIs.FIs.Max(Function(e) e.IssuedDate)
            End If
            Dim _DelayedSignature As New DelayedSignatureHelperClass With {.Name = _ParentGuardian1Name, .FamilyWicId = _WiCIDStr,
                                                                           .PrintedDate = _PrintDate, .FamilyId = _FamilyWithDelayedFIs.familyId,
                                                                           .Instruments = _FamilyWithDelayedFIs.FIs}
            ' Whenever any row's void selection changes, the Void button state is recomputed over
            ' every row. It is True if at least one row is marked ShouldbeVoided.
            AddHandler _DelayedSignature.VoidFoodInstrumentsListChanged, Sub()
                                                                             IsVoidEnabled = DelayedList.Where(Function(_Delayedsign) _Delayedsign.ShouldbeVoided).Any()
                                                                         End Sub
            DelayedList.Add(_DelayedSignature)
        Next

        Dim _allDelayedInstrumentsIDList As List(Of Integer) = (From _Item In _AllDelayedSignatureFoodInstruments Select _Item.ID).ToList
        m_FoodInstrumentIDListAssociatedToInventory = FormulaInventoryFoodInstrument.GetFoodInstrumentIDListAssociatedToInventoryWithSignaturePending(Tormevo.Model.Clinic.Current.ID)
        m_FoodInstrumentIDListAssociatedToCAPWarehouse = FormulaInventoryFoodInstrument.GetFoodInstrumentIDListAssociatedToCAPWarehouseWithSignaturePending(Tormevo.Model.Clinic.Current.ID)

        m_DelayedSignatureFoodInstrumentParticipations = DelayedSignatureFoodInstrumentParticipation.GetDelayedSignatureFoodInstrumentParticipationsByClinicID(Tormevo.Model.Clinic.Current.ID)
    End Sub

    ''' <summary>
    ''' Handler for the void-successful event; its parameter is ignored. It unsubscribes itself, so
    ''' the subscription lasts for one action only and a later event cannot remove a different row.
    ''' The message uses the removed row's instrument count when the action was a void.
    ''' </summary>
    Private Sub RemoveDelayedItem(param As Object)
        DelayedList.Remove(ItemWithAction)
        EventAggregatorservice.EventService.GetEvent(Of Events.ConfirmVoidFIVoidFISuccessfulEvent).Unsubscribe(AddressOf RemoveDelayedItem)
        If m_IsVoid = True Then
            PostStatusMessage(String.Format(StringTable.Food.FoodInstrument.InformationMessages.FoodInstrumentsVoidedConfirmation, ItemWithAction.InstrumentsCount))
        Else
            PostStatusMessage(StringTable.Food.FoodInstrument.InformationMessages.SignatureSavedSucessfully)
        End If
    End Sub
    ''' <summary>
    ''' Runs when the popup's save button is pressed. It detaches both handlers from the current
    ''' popup, drops the void subscription, and rebuilds the whole list from stored data rather than
    ''' removing one row.
    ''' </summary>
    Private Sub SignatureSaved()
        RemoveHandler m_PrintandSignVM.RetryEBTClicked, AddressOf EBTFoodIssuanceRetry
        RemoveHandler m_PrintandSignVM.SaveButtonPressed, AddressOf SignatureSaved
        EventAggregatorservice.EventService.GetEvent(Of Events.ConfirmVoidFIVoidFISuccessfulEvent).Unsubscribe(AddressOf RemoveDelayedItem)
        PostStatusMessage(StringTable.Food.FoodInstrument.InformationMessages.SignatureSavedSucessfully)
        Initialize()
    End Sub
    ''' <summary>
    ''' Splits the family's instruments into three groups: those tied to inventory, those tied to
    ''' the CAP warehouse, and the rest. When EBT is enabled, it first retries benefits that
    ''' previously failed. It then either opens PrintandSign or, on an unrecoverable EBT failure,
    ''' drops the row and shows the EBT responses.
    ''' </summary>
    Private Sub Edit(delayedSignatureHelper As DelayedSignatureHelperClass)
        Dim _delayedFoodInstruments As List(Of FoodInstrument) = delayedSignatureHelper.Instruments.ToList
        Dim _delayedFoodInstrumentIdList As List(Of Integer) = _delayedFoodInstruments.Select(Function(_Item) _Item.ID).ToList
        Dim _FoodInstrumentsAssociatedToInventory As List(Of FoodInstrument) = Nothing
        Dim _FoodInstrumentsAssociatedToCAPWarehouse As List(Of FoodInstrument) = Nothing
        Dim _privateFoodInstrumentListAssociatedToCAPOrInventoryWithSignaturePendingIdList As New List(Of Integer)
        ' Count is converted implicitly to Boolean, so this branch runs only when the list is
        ' non-empty.
        If Not m_FoodInstrumentIDListAssociatedToInventory Is Nothing AndAlso m_FoodInstrumentIDListAssociatedToInventory.Count Then
            _FoodInstrumentsAssociatedToInventory = _delayedFoodInstruments.FindAll(Function(e) m_FoodInstrumentIDListAssociatedToInventory.Contains(e.ID))
            ' The whole clinic-wide ID list is added, which is harmless because it is only used
            ' for Contains filtering. For example, family instruments {10, 11, 12} and an
            ' inventory list {11, 40} give an inventory subset {11} and remaining {10, 12}.
            _privateFoodInstrumentListAssociatedToCAPOrInventoryWithSignaturePendingIdList.AddRange(m_FoodInstrumentIDListAssociatedToInventory)
        End If

        If Not m_FoodInstrumentIDListAssociatedToCAPWarehouse Is Nothing AndAlso m_FoodInstrumentIDListAssociatedToCAPWarehouse.Count Then
            _FoodInstrumentsAssociatedToCAPWarehouse = _delayedFoodInstruments.FindAll(Function(e) m_FoodInstrumentIDListAssociatedToCAPWarehouse.Contains(e.ID))
            _privateFoodInstrumentListAssociatedToCAPOrInventoryWithSignaturePendingIdList.AddRange(m_FoodInstrumentIDListAssociatedToCAPWarehouse)
        End If

        Dim _remainingDelayedFIsList As List(Of FoodInstrument) = _delayedFoodInstruments.FindAll(Function(e) Not _privateFoodInstrumentListAssociatedToCAPOrInventoryWithSignaturePendingIdList.Contains(e.ID))
        ' Participations are matched against every instrument of the family, including those tied
        ' to inventory or the warehouse.
        Dim _remainingDelayedSigsFIParticipations As List(Of DelayedSignatureFoodInstrumentParticipation) = m_DelayedSignatureFoodInstrumentParticipations.FindAll(Function(e) _delayedFoodInstrumentIdList.Contains(e.FoodInstrumentID))
        Dim _remainingDelayedSigsParticipations As List(Of DelayedSignatureParticipation) = DelayedSignatureParticipation.CreateDelayedSignatureParticipations(_remainingDelayedSigsFIParticipations)
        Dim _remainingDelayedSigsFIDelayedSigsParticipationToFIs As List(Of DelayedSignatureFoodInstrumentParticipation) = DelayedSignatureParticipation.CreateDelayedSignatureParticipationToFIs(_remainingDelayedSigsFIParticipations)
        Dim _EBTIssuanceResults As New FoodIssuanceReturnObject
        ' EBT handling runs only when the clinic flag has a value and it is True; Nothing counts
        ' as disabled.
        If Tormevo.Model.Clinic.Current.IsEBTEnabled.HasValue AndAlso Tormevo.Model.Clinic.Current.IsEBTEnabled.Value Then
            Dim _previousEBTIssuanceFailures As List(Of Integer) = FoodIssuance.DeterminePreviousEBTIssuanceFailures(_delayedFoodInstrumentIdList)

            ' First get failed EBT issue or failed void info and successful void info
            If Not _previousEBTIssuanceFailures Is Nothing AndAlso _previousEBTIssuanceFailures.Count > 0 Then
                ' Keeps participations whose instrument is not tied to inventory or the warehouse
                ' and whose ID is among the previous EBT issuance failures.
                Dim _failedVoidDelayedSignFIPList As List(Of DelayedSignatureFoodInstrumentParticipation) = m_DelayedSignatureFoodInstrumentParticipations.FindAll(Function(e) Not _privateFoodInstrumentListAssociatedToCAPOrInventoryWithSignaturePendingIdList.Contains(e.FoodInstrumentID)).FindAll(Function(e) _previousEBTIssuanceFailures.Contains(e.FoodInstrumentID))
                Dim _familyToAggregate As New Family With {.ID = delayedSignatureHelper.FamilyId}
                Dim _delayedSignatureFIsListByFamilies As List(Of Tuple(Of Individual, List(Of FoodInstrument))) = FoodIssuance.CreateFoodInstrumentsForEachFamilyAggregation(_familyToAggregate.LivingIndividuals, _failedVoidDelayedSignFIPList)

                ' Uses location 1 when online and the disconnected server ID otherwise. The later
                ' argument Not Online marks the transaction as offline.
                Dim _EBTTransactionLocationId As Integer = If(DisconnectedParameters.Online, 1, DisconnectedParameters.DisconnectedServerID)

                _EBTIssuanceResults = FoodIssuance.IssueEBTBenefitsFirstCleaningUpAnyPreviousVoidErrorsForTheGivenFIs(_EBTTransactionLocationId, delayedSignatureHelper.FamilyWicId, _delayedSignatureFIsListByFamilies, Not DisconnectedParameters.Online, 0)
            End If

            Dim _family As Family = Nothing
            ' If _EBTIssuanceResults was never reassigned, it is a fresh default object, and the
            ' popup is built with its error code.
            If Not _EBTIssuanceResults.IsUnrecoverableFailure Then
                _family = Family.GetFamily(delayedSignatureHelper.FamilyId)
                PrintandSignVM = New PrintandSign(_EBTIssuanceResults.GetEBTErrorCode, _family, delayedSignatureHelper.FamilyId, _remainingDelayedSigsParticipations, _remainingDelayedSigsFIDelayedSigsParticipationToFIs, _remainingDelayedFIsList, _FoodInstrumentsAssociatedToInventory, _FoodInstrumentsAssociatedToCAPWarehouse)
            End If
        Else
            PrintandSignVM = New PrintandSign(_remainingDelayedFIsList, _remainingDelayedSigsParticipations, _FoodInstrumentsAssociatedToInventory, _FoodInstrumentsAssociatedToCAPWarehouse, PrintandSignProcessType.DelayedSignatures, _remainingDelayedSigsFIDelayedSigsParticipationToFIs)
        End If

        ' On an unrecoverable failure the row is dropped without opening a popup. The count of
        ' automatically voided instruments is posted, and the method exits before any handlers are
        ' attached.
        If _EBTIssuanceResults.IsUnrecoverableFailure Then
            DelayedList.Remove(delayedSignatureHelper)
            EventAggregatorservice.EventService.GetEvent(Of Events.ConfirmVoidFIVoidFISuccessfulEvent).Unsubscribe(AddressOf RemoveDelayedItem)
            Dim _numFoodInstrumentsVoided As Integer = _EBTIssuanceResults.GetAutomaticallyVoidedFoodInstrumentCount()
            If _numFoodInstrumentsVoided > 0 Then
                PostStatusMessage(String.Format(StringTable.Food.FoodInstrument.InformationMessages.EBTFoodBenefitsVoidedConfirmation, _numFoodInstrumentsVoided, 0))
            End If
            ShowEBTResponses(Of EBTAdjustBenefitsRequest)(_EBTIssuanceResults.EBTResponses)
            Exit Sub
        End If

        ' From here on the popup is open for this row as a signature action, so RemoveDelayedItem
        ' will report a saved signature.
        ItemWithAction = delayedSignatureHelper
        m_IsVoid = False
        ' Handlers are attached to the popup instance just created. SignatureSaved and
        ' EBTFoodIssuanceRetry detach them, so a retry does not leave duplicates on the old
        ' instance.
        AddHandler m_PrintandSignVM.RetryEBTClicked, AddressOf EBTFoodIssuanceRetry
        AddHandler m_PrintandSignVM.SaveButtonPressed, AddressOf SignatureSaved
        ' UIThread delivery is used because the handler changes DelayedList and posts status
        ' messages.
        EventAggregatorservice.EventService.GetEvent(Of Events.ConfirmVoidFIVoidFISuccessfulEvent).Subscribe(AddressOf RemoveDelayedItem, ThreadOption.UIThread)
        m_PrintandSignVM.ShowPopup = True
    End Sub
    Private Sub Void(delayedSignatureHelper As DelayedSignatureHelperClass)

        ' Only instruments whose creation status ID is in this set are offered for voiding.
        Dim creationStatusIDs As Integer() = {1, 2, 3}

        Dim _FIHelperVMlist As IEnumerable(Of FoodInstrumentHelperVM) = (From _FI In delayedSignatureHelper.Instruments
                                                                         Where creationStatusIDs.Contains(_FI.ctFICreationStatusID)
                                                                         Select New FoodInstrumentHelperVM(_FI))
        Dim _totalFIs As Integer = delayedSignatureHelper.Instruments.Count
        Dim _FIHelperVMCount As Integer = _FIHelperVMlist.Count

        If _FIHelperVMCount > 0 Then
            ' For example, with 5 instruments of which 3 are voidable, the message reports 2 that
            ' cannot be voided and the 3 go to the confirmation dialog.
            If _FIHelperVMCount < _totalFIs Then
                PostStatusMessage(String.Format(StringTable.Food.FarmersMarket.FoodInstrument.ValidationErrorMessages.NoFoodInstrumentVoidable, _totalFIs - _FIHelperVMCount), StatusMessageTypeEnum.Informational)
            End If
            ItemWithAction = delayedSignatureHelper
            m_IsVoid = True
            ' When the confirmation popup closes, any unrecoverable EBT responses collected by the
            ' dialog are shown.
            ConfirmVoidVM = New ConfirmVoidFI(New ObservableCollection(Of FoodInstrumentHelperVM)(_FIHelperVMlist), False) With {.MessageBoxVM = Me.MessageBoxVM,
                                                                                                                                 .PopupClosed = Sub()
                                                                                                                                                    ShowEBTResponses(Of EBTAdjustBenefitsRequest)(ConfirmVoidVM.EBTResponses)
                                                                                                                                                End Sub,
                                                                                                                                 .ShowPopup = True}
            EventAggregatorservice.EventService.GetEvent(Of Events.ConfirmVoidFIVoidFISuccessfulEvent).Subscribe(AddressOf RemoveDelayedItem, ThreadOption.UIThread)
        Else
            ' With nothing voidable, no dialog opens and no subscription is made; the message
            ' reports the total count.
            PostStatusMessage(String.Format(StringTable.Food.FarmersMarket.FoodInstrument.ValidationErrorMessages.NoFoodInstrumentVoidable, _totalFIs), StatusMessageTypeEnum.Informational)
        End If

    End Sub
    ''' <summary>
    ''' Navigation back is requested by publishing the event with no payload.
    ''' </summary>
    Private Sub Cancel()
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Detaches from the current popup before Edit builds a new one for the same row and reattaches
    ''' the handlers there.
    ''' </summary>
    Private Sub EBTFoodIssuanceRetry()
        RemoveHandler m_PrintandSignVM.RetryEBTClicked, AddressOf EBTFoodIssuanceRetry
        RemoveHandler m_PrintandSignVM.SaveButtonPressed, AddressOf SignatureSaved
        Edit(ItemWithAction)
    End Sub

    ''' <summary>
    ''' The popup appears only when the list is not Nothing and at least one pair is an
    ''' unrecoverable failure.
    ''' </summary>
    Private Sub ShowEBTResponses(Of T)(ByVal pairs As List(Of EBTRequestResponsePair(Of T)))
        If pairs IsNot Nothing AndAlso pairs.Any(Function(r) r.IsUnrecoverableFailure()) Then
            ResponseMessagePopup = New EBTResponseMessagePopup(pairs.GetRequests(), pairs.GetResponses())
            ResponseMessagePopup.ShowPopup = True
        End If
    End Sub

#End Region 'end businesslogic

#Region "Commands"
    ''' <summary>
    ''' A new command is built on each read. The parameter is the row to edit, and the command can
    ''' run only when the page is editable.
    ''' </summary>
    Public ReadOnly Property EditCommand As ICommand
        Get
            Return New RelayCommand(Sub(o) Edit(o), Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property VoidCommand As ICommand
        Get
            ' Enabled only when the page is editable and the user has update access to the delayed
            ' food instrument signatures area.
            Return New RelayCommand(Sub(o) Void(o), Function() Not PageIsReadOnly And SecurityManager.HasUpdateAccess(Security.SecurityArea.FeatureDelayedFoodINstrumentSignatures))
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(Sub(o) Cancel())
        End Get
    End Property

#End Region 'end commands

    Private m_ConfirmVoidVM As ConfirmVoidFI
    Public Property ConfirmVoidVM As ConfirmVoidFI
        Get
            Return m_ConfirmVoidVM
        End Get
        Set(value As ConfirmVoidFI)
            m_ConfirmVoidVM = value
            RaisePropertyChanged("ConfirmVoidVM")
        End Set
    End Property

    Private m_ResponseMessagePopup As EBTResponseMessagePopup
    Public Property ResponseMessagePopup As EBTResponseMessagePopup
        Get
            Return m_ResponseMessagePopup
        End Get
        Set(value As EBTResponseMessagePopup)
            ' Skips the change notification when the same instance is assigned again.
            If m_ResponseMessagePopup Is value Then Exit Property
            m_ResponseMessagePopup = value
            RaisePropertyChanged("ResponseMessagePopup")
        End Set
    End Property

End Class
