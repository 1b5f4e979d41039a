' Drives a screen that moves a family from its current clinic to the clinic the logged-in user is
' currently working in. Construction finds both clinics and decides whether a transfer is allowed:
' it is blocked when the clinics match or a living participant has a pending delayed signature.
' TransferCommand opens a confirmation popup, and TransferOkCommand runs DoTransfer. DoTransfer
' saves any edited comment thread, calls the model transfer and sends EBT updates. It then either
' asks about cancelling scheduled appointments and classes, or moves unreturned issued items
' between the two clinics' warehouses. Both completion paths reload the family and publish
' UpdateCurrentFamilyEvent and a navigate-back event.
Imports System.Windows

Public Class InStateClinicToClinicTransfer
    Inherits ViewModelBase

    ''' <summary>
    ''' Family being transferred. It is replaced by a freshly loaded copy after a transfer, so the
    ''' clinic names then reflect the new clinic.
    ''' </summary>
    Private m_Family As Model.Family
    Private m_ParticipantTransfer As Model.ParticipantTransfer
    Private m_FamilyInformation As FamilyInformation
    Private m_CurrentAgencyName As String
    Private m_CurrentClinicName As String
    Private m_CurrentAgencyClinics As IList(Of Model.Clinic)
    ''' <summary>
    ''' Stays False unless Initialize finds a different receiving clinic and no pending signatures.
    ''' It also feeds TransferCommand's CanExecute.
    ''' </summary>
    Private m_EnableTransfer As Boolean = False
    Private m_ShowPopup As Boolean
    Private m_ReceivingAgencyName As String
    Private m_ReceivingClinicName As String
    Private m_ReceivingAgency As Model.LocalAgency
    Private m_ReceivingClinic As Model.Clinic
    Private m_CurrentClinic As Model.Clinic
    ''' <summary>
    ''' Set only when DoTransfer saves a dirty comment thread. Otherwise its current value,
    ''' initially Nothing, is passed to TransferClinic.
    ''' </summary>
    Private m_CommentThreadID As Integer?
    Private m_ThreadedCommentsVM As ThreadedComments
    ''' <summary>
    ''' Filled in DoTransfer before the cancellation prompt and read later by
    ''' OnCancelAppointmentORClassConfirm, because the prompt's answer arrives in a callback.
    ''' </summary>
    Private m_ScheduledAppointmentIDs As New List(Of Integer)
    Private m_IsClassesScheduledForFamily As Boolean = False
    ''' <summary>
    ''' The parameterless form takes the family currently selected in the participant services
    ''' navigation manager.
    ''' </summary>
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentFamily)
    End Sub

    Public Sub New(ByVal Family As Model.Family)
        Me.HelpLink = Help.Transfer_Between_Agency_or_Clinic
        Me.m_Family = Family
        ' Without the full clinic, local agency and state agency chain, the constructor stops
        ' here. Initialize never runs, FamilyInformation stays Nothing and EnableTransfer stays
        ' False.
        If m_Family Is Nothing OrElse m_Family.Clinic Is Nothing OrElse m_Family.Clinic.LocalAgency Is Nothing OrElse m_Family.Clinic.LocalAgency.StateAgency Is Nothing Then
            Return
        End If
        Me.Initialize()
        ' Cleared after Initialize so the freshly built page starts clean.
        Me.PageIsDirty = False
    End Sub

    Public Property CurrentAgencyName() As String
        Get
            Return Me.m_CurrentAgencyName
        End Get
        Private Set(ByVal value As String)
            Me.m_CurrentAgencyName = value
            Me.RaisePropertyChanged("CurrentAgencyName")
        End Set
    End Property

    Public Property CurrentClinicName() As String
        Get
            Return Me.m_CurrentClinicName
        End Get
        Private Set(ByVal value As String)
            Me.m_CurrentClinicName = value
            Me.RaisePropertyChanged("CurrentClinicName")
        End Set
    End Property

    Public ReadOnly Property FamilyInformation() As FamilyInformation
        Get
            Return Me.m_FamilyInformation
        End Get
    End Property

    Public Property EnableTransfer() As Boolean
        Get
            Return Me.m_EnableTransfer
        End Get
        Private Set(ByVal value As Boolean)
            Me.m_EnableTransfer = value
            Me.RaisePropertyChanged("EnableTransfer")
        End Set
    End Property


    ''' <summary>
    ''' Every individual in the family, not a user selection. DoTransfer joins their full names into
    ''' the success message.
    ''' </summary>
    Public ReadOnly Property SelectedParticipants() As IList(Of Model.Individual)
        Get
            Return Me.m_Family.AllIndividuals
        End Get
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return Me.m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            Me.m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property ReceivingAgencyName() As String
        Get
            Return Me.m_ReceivingAgencyName
        End Get
        Private Set(ByVal value As String)
            Me.m_ReceivingAgencyName = value
            Me.RaisePropertyChanged("ReceivingAgencyName")
        End Set
    End Property

    Public Property ReceivingClinicName() As String
        Get
            Return Me.m_ReceivingClinicName
        End Get
        Private Set(ByVal value As String)
            Me.m_ReceivingClinicName = value
            Me.RaisePropertyChanged("ReceivingClinicName")
        End Set
    End Property

    ''' <summary>
    ''' Created on first access. Its add, edit and delete events are wired so each comment change
    ''' copies the comment view model's dirty flag onto this page.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            If Me.m_ThreadedCommentsVM Is Nothing Then
                Me.m_ThreadedCommentsVM = New ThreadedComments()
                AddHandler Me.m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler Me.m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler Me.m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return Me.m_ThreadedCommentsVM
        End Get
    End Property
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        If Me.m_ThreadedCommentsVM IsNot Nothing Then
            Me.PageIsDirty = Me.m_ThreadedCommentsVM.PageIsDirty
        End If
    End Sub

    ''' <summary>
    ''' DisplayFamilyClinicDetails must run before the clinic comparison below, because that call is
    ''' what sets m_CurrentClinic and m_ReceivingClinic.
    ''' </summary>
    Private Sub Initialize()
        Me.m_ParticipantTransfer = New Model.ParticipantTransfer
        Me.m_FamilyInformation = New FamilyInformation(Me.m_Family, False, True)
        Me.DisplayFamilyClinicDetails()
        'Added because when a Pending Signature of Participation delegation form is open for a withdrawn individual and an attempt is made to withdraw the other individual in the family, the system throws an error message.
        Dim individualids As List(Of Integer) = Me.m_Family.LivingIndividuals.Select(Function(_Ind) _Ind.ID).ToList()
        Dim PendingSignatureIDs As List(Of Integer) = Model.DelayedSignatureParticipation.GetIndividualIDListWithDelayedSignatureParticipations(individualids)
        'Added because when a Pending Signature of Participation delegation form is open for a withdrawn individual and an attempt is made to withdraw the other individual in the family, the system throws an error message.            
        If Me.m_ReceivingClinic.ID = Me.m_CurrentClinic.ID Then
            Me.ShowMessageBox(StringTable.ParticipantTransfer.InformationMessages.FamilyPushFail, "Information", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
            Me.EnableTransfer = False
        ElseIf PendingSignatureIDs IsNot Nothing AndAlso PendingSignatureIDs.Count <> 0 Then
            Me.ShowMessageBox(StringTable.ParticipantTransfer.InformationMessages.SignaturePendingTransferNotAllowed, "Signature Pending", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
            Me.EnableTransfer = False
        Else
            Me.EnableTransfer = True
        End If
    End Sub

    ''' <summary>
    ''' The current clinic and agency come from the family. The receiving clinic and agency are the
    ''' logged-in user's entries whose IDs match Model.Clinic.Current. When this runs again after a
    ''' reload, the family's new clinic therefore shows as current.
    ''' </summary>
    Private Sub DisplayFamilyClinicDetails()
        Me.m_CurrentClinic = Me.m_Family.Clinic
        If Me.m_CurrentClinic IsNot Nothing Then
            Me.CurrentClinicName = Me.m_CurrentClinic.DisplayName
            If Me.m_CurrentClinic.LocalAgency IsNot Nothing Then
                Me.CurrentAgencyName = Me.m_CurrentClinic.LocalAgency.DisplayName
                ' Single requires exactly one of the user's clinics to carry the current clinic's
                ' ID. None or several raise an exception rather than yield Nothing.
                Me.m_ReceivingClinic = (From _Clinic In Model.AppUser.LoggedInUser.Clinics _
                                       Where _Clinic.ID = Model.Clinic.Current.ID _
                                       Select _Clinic).Single()
                If Me.m_ReceivingClinic IsNot Nothing Then
                    Me.ReceivingClinicName = Me.m_ReceivingClinic.DisplayName
                End If
                Me.m_ReceivingAgency = (From _LocalAgency In Model.AppUser.LoggedInUser.LocalAgencies _
                                           Where _LocalAgency.ID = Model.Clinic.Current.LocalAgencyID _
                                           Select _LocalAgency).Single()
                If Me.m_ReceivingAgency IsNot Nothing Then
                    Me.ReceivingAgencyName = Me.m_ReceivingAgency.DisplayName
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Only opens the confirmation popup. The transfer itself waits for TransferOkCommand.
    ''' </summary>
    Private Sub OnTransfer(ByVal NavigateTo As Object)
        Me.ShowPopup = True
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Returns False only when the cancellation prompt was shown, so OnTransferConfirm leaves event
    ''' publishing to OnCancelAppointmentORClassConfirm. A failed transfer still returns True after
    ''' posting its warning.
    ''' </summary>
    Private Function DoTransfer() As Boolean
        Dim IsTransferSucess As Boolean = True
        ' A dirty comment thread is saved first so its ID can go with the transfer record. If
        ' saving fails, the transfer proceeds with m_CommentThreadID unchanged.
        If Me.ThreadedCommentsVM.PageIsDirty Then
            Dim saveCommentThreadret As Boolean = m_ThreadedCommentsVM.SaveCommentThread(False)
            If saveCommentThreadret Then
                Me.m_CommentThreadID = Me.m_ThreadedCommentsVM.CommentThreadID
            End If
        End If
        IsTransferSucess = Me.m_ParticipantTransfer.TransferClinic(m_Family.ID, m_Family.Clinic.ID, Me.m_ReceivingClinic.ID, Me.m_CommentThreadID)

        ' This block runs only when EBT is enabled and TransferClinic returned True.
        If IsTransferSucess AndAlso Me.m_ReceivingClinic IsNot Nothing AndAlso Model.SystemConfiguration.Current.IsEBTEnabled Then
            Dim EbtRequestList As New List(Of Model.EBTUpdateEBARequest)
            Dim IndividualExists As Boolean = False
            ' Builds one EBA request per foster child, plus one for the first non-foster
            ' individual only. Example with A (not foster), B (foster), C (not foster): A passes
            ' because the flag is False and sets it, B passes as a foster child, and C is skipped,
            ' giving two requests.
            For Each _individual In Me.m_Family.LivingIndividuals
                If _individual.IsFosterChild OrElse IndividualExists = False Then
                    IndividualExists = IndividualExists OrElse _individual.IsFosterChild = False
                    Dim EBTRequest As New Model.EBTUpdateEBARequest(Me.m_ReceivingClinic, Me.m_Family, _individual, Nothing, Nothing)
                    EbtRequestList.Add(EBTRequest)
                End If
            Next
            Model.Family.CreateOrUpdateEBA(EbtRequestList)
        End If
        If IsTransferSucess Then
            Dim cartInstrumentsList As List(Of Model.ProductItemIssuance)
            ' Appointment IDs are kept in a field because the prompt's answer is handled later in
            ' OnCancelAppointmentORClassConfirm.
            Dim appointments As List(Of Model.Appointment) = m_Family.GetScheduledAppointmentsForIndividuals()
            Me.m_ScheduledAppointmentIDs = appointments.Select(Function(_A) _A.ID).ToList


            m_IsClassesScheduledForFamily = Model.NutritionEducationClass.IsNutritionEducationClassScheduledForFamily(Me.m_Family.ID)
            ' On this path the transfer is already committed, and the user only decides whether to
            ' cancel those bookings. The success message, warehouse moves and family reload in the
            ' Else branch are not done here.
            If (appointments IsNot Nothing AndAlso appointments.Count > 0) OrElse m_IsClassesScheduledForFamily Then
                ShowMessageBox("Do you want to Cancel Scheduled Appointments/NutritionEducationClass", "Confirmation", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Information, AddressOf OnCancelAppointmentORClassConfirm, False)
                Return False
            Else
                Dim sb As New System.Text.StringBuilder()
                For Each participant As Model.Individual In Me.SelectedParticipants
                    If Not String.IsNullOrEmpty(sb.ToString()) Then sb.Append(",")
                    sb.Append(participant.FullName)
                Next
                Dim statusMsg As New Events.StatusMessageEventArgs(
                    String.Format(StringTable.ParticipantTransfer.InformationMessages.ClinicTransferSuccessful, sb.ToString(), Me.CurrentClinicName, Me.ReceivingClinicName),
                    Events.StatusMessageTypeEnum.Informational)
                EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.ShowStatusMessageBoxEvent).Publish(statusMsg)
                ' Only issued items with no actual return date move with the family.
                cartInstrumentsList = Model.ProductItemIssuance.GetCurrentProductItemIssuancesForFamily(Me.m_Family.ID).Where(Function(_I) Not _I.ActualReturnDate.HasValue).ToList()
                If cartInstrumentsList.Count > 0 Then
                    Dim items = Model.InventoryTransaction.GetInventoryTransactionByItemID(cartInstrumentsList(0).ItemID).Where(Function(_IT) _IT.TransactionType.ID = CType(Model.InventoryTransactionTypeEnum.Deployment, Integer) AndAlso (Not cartInstrumentsList(0).ActualReturnDate.HasValue)).OrderByDescending(Function(_IT) _IT.TransactionDatetime)
                    Dim TransactionItem = items.FirstOrDefault
                    If IsNothing(TransactionItem) Then
                        TransactionItem = Model.InventoryTransaction.GetInventoryTransaction(cartInstrumentsList(0).InventoryTransactionID)
                    End If

                    Dim request As Model.InventoryTransferRequest = New Model.InventoryTransferRequest()

                    ' m_CurrentClinic still holds the family's old clinic here, because the family
                    ' is reloaded only after this block. The source warehouse is therefore the old
                    ' clinic's.
                    request.FromWarehouseID = Model.Warehouse.GetWarehouseByClinicID(Me.m_CurrentClinic.ID).ID
                    Dim fromWarehouse As Model.Warehouse = New Model.Warehouse()
                    fromWarehouse.ID = request.FromWarehouseID.Value
                    request.ToWarehouseID = Model.Warehouse.GetWarehouseByClinicID(Me.m_ReceivingClinic.ID).ID


                    request.RequestAppUserID = Model.AppUser.LoggedInUser.ID
                    request.RequestDate = Model.TormevoDateTime.Now
                    request.ApprovalDate = Model.TormevoDateTime.Now
                    ' The request is created already approved, with request and approval dates
                    ' both set to now, because the item moves are applied directly in the loop
                    ' below.
                    request.ctInventoryTransferRequestStatusID = CType(Model.InventoryTransferRequestStatusEnum.Approved, Integer)
                    request.InventoryTransferRequestProducts = New List(Of Model.InventoryTransferRequestProduct)
                    request.FamilyID = Me.m_Family.ID
                    ' Each unreturned item becomes its own product line with quantity 1 requested,
                    ' approved and received. It is moved out of the source warehouse and into the
                    ' destination one at once.
                    For Each participantInstrument In cartInstrumentsList

                        Dim productID = Model.Item.GetItem(participantInstrument.ItemID)
                        Dim product As Model.InventoryTransferRequestProduct = New Model.InventoryTransferRequestProduct() With {
                .ProductID = productID.ProductID,
                .QuantityRequested = 1
            }
                        product.InventoryTransferRequestItems = New List(Of Model.InventoryTransferRequestItem)
                        Dim requestedItem As New Model.InventoryTransferRequestItem
                        requestedItem.ItemID = participantInstrument.ItemID
                        requestedItem.InventoryTransferRequestProductID = productID.ProductID
                        requestedItem.QuantityApproved = 1
                        requestedItem.QuantityReceived = 1
                        product.InventoryTransferRequestItems.Add(requestedItem)
                        request.InventoryTransferRequestProducts.Add(product)
                        fromWarehouse.TransferOut(participantInstrument.ItemID, 1, request.ToWarehouseID)
                        Dim toWarehouse = Model.Warehouse.GetWarehouse(request.ToWarehouseID)
                        toWarehouse.TransferIn(participantInstrument.ItemID, 1)

                    Next

                    ' Saved after the loop so the request carries every product line. A task is
                    ' then raised for the saved request.
                    request.Save()

                    Model.WICTask.CreateInventoryTransferRequestTask(request)
                End If

                ' Reloading the family and clearing cached clinics before
                ' DisplayFamilyClinicDetails makes the current clinic and agency names show the
                ' receiving clinic.
                Me.m_Family = Me.m_ParticipantTransfer.GetFamily(Me.m_Family.ID)
                Me.m_CurrentAgencyClinics = Nothing
                Me.DisplayFamilyClinicDetails()
                Me.PageIsDirty = False
            End If
        Else
            Dim statusMsg As New Events.StatusMessageEventArgs(
                StringTable.ParticipantTransfer.InformationMessages.ClinicTransferFail,
                Events.StatusMessageTypeEnum.Warning)
            EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.ShowStatusMessageBoxEvent).Publish(statusMsg)
        End If
        Return True
    End Function

    ''' <summary>
    ''' UpdateCurrentFamilyEvent hands the reloaded family to other listeners before the
    ''' navigate-back event leaves this page.
    ''' </summary>
    Private Sub PublishEvents()
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.UpdateCurrentFamilyEvent).Publish(Me.m_Family)
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub OnTransferConfirm(ByVal NavigateTo As Object)
        Me.ShowPopup = False
        If Me.DoTransfer() Then
            Me.PublishEvents()
        End If
    End Sub

    ''' <summary>
    ''' Runs after the transfer has already succeeded. A Yes cancels the appointments gathered in
    ''' DoTransfer and the family's nutrition education classes. Either answer reloads the family,
    ''' publishes the events and reports success.
    ''' </summary>
    Private Sub OnCancelAppointmentORClassConfirm(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            Model.AppointmentModule.CancelAppointment(m_ScheduledAppointmentIDs, 1, True)
            Dim result As Boolean = Model.NutritionEducationClass.CancelNutritionEducationClassForFamily(Me.m_Family.ID, Nothing, 0)
        End If
        Me.m_Family = Me.m_ParticipantTransfer.GetFamily(Me.m_Family.ID)
        Me.m_CurrentAgencyClinics = Nothing
        Me.DisplayFamilyClinicDetails()
        Me.PageIsDirty = False
        Me.PublishEvents()
        Dim statusMsg As New Events.StatusMessageEventArgs(
            StringTable.ParticipantTransfer.InformationMessages.ClinicTransferSuccess,
            Events.StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.ShowStatusMessageBoxEvent).Publish(statusMsg)

    End Sub

    ''' <summary>
    ''' Closes the popup without transferring. The page and its state stay as they were.
    ''' </summary>
    Private Sub OnTransferCancel(ByVal NavigateTo As Object)
        Me.ShowPopup = False
    End Sub

    ''' <summary>
    ''' Each read returns a new RelayCommand. CanExecute is SecurityManager.HasAccess given the push
    ''' permission and EnableTransfer, so a block set in Initialize reaches the button.
    ''' </summary>
    Public ReadOnly Property TransferCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnTransfer, Function() SecurityManager.HasAccess(AccessPermissionIDEnum.ReceivingClinicFamilyPushFamily, Me.EnableTransfer))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' The popup's confirm button. CanExecute checks update access to the same push permission.
    ''' </summary>
    Public ReadOnly Property TransferOkCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnTransferConfirm, Function() SecurityManager.HasUpdateAccess(AccessPermissionIDEnum.ReceivingClinicFamilyPushFamily, True))
        End Get
    End Property

    Public ReadOnly Property TransferCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnTransferCancel)
        End Get
    End Property

End Class
