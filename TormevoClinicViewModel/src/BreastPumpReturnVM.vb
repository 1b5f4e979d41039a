' Handles returning an issued breast pump for the individual currently open in participant
' navigation. On construction it finds that individual's outstanding pump issuance and, when one
' exists, follows a later inventory transaction of type 18 for the same item. It then fills the
' serial number, issue date and expected return date, and sets the actual return date to today.
' The user captures a return signature in a popup, can add threaded comments and can preview a
' mail-merged return agreement. Saving needs both a return date and a signature. It stores the
' signature, puts the item back into warehouse inventory, alerts any family that reserved it,
' updates the issuance contact and navigates back, while unloading removes the temporary signature
' file.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Xps
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Xml
Imports System.Printing
Imports System.Windows.Xps.Packaging
Imports System.Windows.Xps.Serialization
Imports System.Windows.Markup
Imports System.Windows.Documents
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Clinic.ViewModel.Services
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Runtime.CompilerServices

Public Class BreastPumpReturnVM
       Inherits ViewModelBase
       Implements ISavable


#Region "Fields"

       ''' <summary>
       ''' Active certification of the individual, read once in Initialize; its end date is the
       ''' fallback expected return date when the contact has none.
       ''' </summary>
       Private m_ActiveCertDetails As Model.CertificationDetail
       Private m_ReturnSignature As Signature
       Private m_SerialNumber As String
       Private m_ExpectedReturnDate As Nullable(Of DateTime)
       Private m_ActualReturnDate As Nullable(Of DateTime)
       Private m_IssuedDate As Nullable(Of DateTime)
       ''' <summary>
       ''' The outstanding issuance being returned; Nothing when none was found, in which case the
       ''' date fields are cleared and SaveReturn does nothing.
       ''' </summary>
       Private m_BreastPumpIssuanceContact As BreastPumpIssuanceContact
       Private m_Individual As Individual
       ''' <summary>
       ''' Quantity from the detail line of the contact's inventory transaction; stays 0 when no
       ''' detail is found, and it is the quantity handed back to inventory on save.
       ''' </summary>
       Private m_Quantity As Integer
       Private Property ItemQuantity As Integer
       Private Property TransactionItem As Model.Item
       ''' <summary>
       ''' Set when a valid return date is chosen or defaulted to today on load, cleared after a
       ''' successful save; one of the two conditions behind IsSaveEnabled.
       ''' </summary>
       Private Property IsActualReturnDateChanged As Boolean
       ''' <summary>
       ''' Warehouse of the contact's transaction, or the logged-in warehouse when that transaction
       ''' has no positive warehouse ID; it receives the returned pump on save.
       ''' </summary>
       Private Property TransactionWarehouse As Warehouse
       Private Property TransferTransactionWarehouse As Warehouse
       ''' <summary>
       ''' Latest type-18 transaction for the issued item; it replaces the contact's transaction
       ''' when it is dated after the issuance.
       ''' </summary>
       Private Property TransferInventoryTransaction As InventoryTransaction

#End Region

#Region " Properties "
       ''' <summary>
       ''' Save is enabled only when a signature has been captured and a valid return date is set;
       ''' load already defaults the date to today, so normally the signature decides.
       ''' </summary>
       Public ReadOnly Property IsSaveEnabled As Boolean
           Get
               Return IsSignatureCaptured AndAlso IsActualReturnDateChanged
           End Get
       End Property
       Public ReadOnly Property IsBPContactFound As Boolean
           Get
               Return m_BreastPumpIssuanceContact IsNot Nothing
           End Get
       End Property

       Public Property SerialNumber As String
           Get
               Return m_SerialNumber
           End Get
           Set(value As String)
               m_SerialNumber = value
               RaisePropertyChanged("SerialNumber")
           End Set
       End Property
       Public Property ActualReturnDate As Nullable(Of DateTime)
           Get
               Return m_ActualReturnDate
           End Get
           Set(value As Nullable(Of DateTime))
               ' IsDateChanged compares calendar dates only, so picking the same day with a
               ' different time leaves the dirty state and errors untouched.
               If (IsDateChanged(value, m_ActualReturnDate)) Then
                   m_ActualReturnDate = (value)
                   ' Errors are cleared before revalidation so that a date corrected from a future
                   ' day loses its earlier error.
                   ClearValidationErrors("ActualReturnDate")
                   ' ValidateDate returns the overall validity of the view model, so any other
                   ' open error, such as a missing signature, also stops the date from marking the
                   ' page dirty here. Example: with today 10 June, choosing 12 June adds a
                   ' future-date error and IsActualReturnDateChanged keeps its previous value.
                   If m_ActualReturnDate.HasValue AndAlso ValidateDate("ActualReturnDate", value) Then
                       PageIsDirty = True
                       IsActualReturnDateChanged = True
                       RaisePropertyChanged("IsSaveEnabled")
                   End If
               End If
               ' Raised even when the date did not change, so bindings re-read the stored value
               ' after an ignored edit.
               RaisePropertyChanged("ActualReturnDate")
           End Set
       End Property
       ''' <summary>
       ''' The return date is editable only when the loaded pump has a serial number, which requires
       ''' a contact and its item to have been found.
       ''' </summary>
       Public ReadOnly Property EnableActualReturnDate As Boolean
           Get
               Return Not String.IsNullOrEmpty(SerialNumber)
           End Get
       End Property
       Public Property ExpectedReturnDate As Nullable(Of DateTime)
           Get
               Return m_ExpectedReturnDate
           End Get
           Set(value As Nullable(Of DateTime))
               m_ExpectedReturnDate = value
               RaisePropertyChanged("ExpectedReturnDate")
           End Set
       End Property
       Public Property IssuedDate As Nullable(Of DateTime)
           Get
               Return m_IssuedDate
           End Get
           Set(value As Nullable(Of DateTime))
               m_IssuedDate = value
               RaisePropertyChanged("IssuedDate")
           End Set
       End Property
       Public Property RightsandResponsibilitiesVM As PrintPreviewTemplate
           Get
               Return m_RightsandResponsibilities
           End Get
           Set(value As PrintPreviewTemplate)
               m_RightsandResponsibilities = value
               RaisePropertyChanged("RightsandResponsibilitiesVM")
           End Set
       End Property
       Private m_RightsandResponsibilities As PrintPreviewTemplate

       Public ReadOnly Property BreastPumpReturnHelpLink As String
           Get
               Return Help.Breast_Pump_Return
           End Get
       End Property

#End Region

#Region "Construtor"

       ''' <summary>
       ''' Initialize runs here, so the view model is filled for the current individual by the time
       ''' construction returns; ParticipantServicesNavigationManager must already hold a current
       ''' individual because its ID is read.
       ''' </summary>
       Public Sub New()
           ListenforErrorChanges = True
           Initialize()
       End Sub

#End Region

#Region "Commands"

       Private m_ThreadedCommentsVM As ThreadedComments
       ''' <summary>
       ''' Created on first access and reused afterwards. When the contact already has a return
       ''' comment thread, the comments are bound to that thread's ID; otherwise a new thread
       ''' starts, and SaveReturn copies its ID onto the contact once it is saved.
       ''' </summary>
       Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
           Get
               If m_ThreadedCommentsVM Is Nothing Then
                   If m_BreastPumpIssuanceContact IsNot Nothing AndAlso
                      m_BreastPumpIssuanceContact.ReturnCommentThreadID.HasValue Then
                       m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_BreastPumpIssuanceContact.ReturnCommentThreadID.Value})
                   Else
                       m_ThreadedCommentsVM = New ThreadedComments()
                   End If

                   ' All three comment events feed one handler, so any add, edit or delete can
                   ' mark this page dirty.
                   AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                   AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                   AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
               End If

               Return m_ThreadedCommentsVM
           End Get
       End Property
       ''' <summary>
       ''' Dirtiness flows one way only: the page becomes dirty when the comments report changes,
       ''' but nothing here clears it.
       ''' </summary>
       Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
           If m_ThreadedCommentsVM IsNot Nothing Then
               If m_ThreadedCommentsVM.PageIsDirty Then
                   Me.PageIsDirty = True
               End If
           End If
       End Sub

       Public ReadOnly Property CancelCommand As ICommand
           Get
               ' Each read returns a new command with no can-execute check, so cancel and save are
               ' not gated by permissions.
               Return New RelayCommand(AddressOf OnCancel)
           End Get
       End Property
       Public ReadOnly Property ReturnSaveCommand As ICommand
           Get
               Return New RelayCommand(AddressOf OnSave)
           End Get
       End Property

       Public ReadOnly Property OnReturnAgreementCommand() As ICommand
           Get
               ' Can-execute defers to SecurityManager with the return-agreement permission and
               ' whether the page is editable.
               Return New RelayCommand(AddressOf OnReturnAgreement, Function() SecurityManager.HasAccess(Permission.CreateReturnAgreement, Not PageIsReadOnly))
           End Get
       End Property


       Private m_ReturnSignatureVM As SignatureVM
       Public Property ReturnSignatureVM As SignatureVM
           Get
               Return m_ReturnSignatureVM
           End Get
           Set(value As SignatureVM)
               ' Assigning Nothing records a signature-required error; any other value only clears
               ' the previous one.
               m_ReturnSignatureVM = value
               ' clear validation errors
               ClearValidationErrors("ReturnSignatureVM")

               If m_ReturnSignatureVM Is Nothing Then
                   AddValidationError("ReturnSignatureVM", StringTable.BreastPumpIssuance.SignatureRequired, MessageType.Erratum)
               End If

               RaisePropertyChanged("ReturnSignatureVM")
           End Set
       End Property

       Public ReadOnly Property CaptureSignatureCommand() As ICommand
           Get
               ' Same gating pattern as the agreement command, using the capture-signature
               ' permission.
               Return New RelayCommand(AddressOf OnCaptureSignature, Function() SecurityManager.HasAccess(Permission.BreastPumpReturnCaptureSignature, Not PageIsReadOnly))
           End Get
       End Property

       Private Sub OnCaptureSignature(e As Object)
           'Sets ReturnSignatureVM to popup auth dialog or images.            

           ReturnSignatureVM = New SignatureVM(New Signature(), Me.MessageBoxVM)

           'Click on View Signature button show psedu popup window to capture Signature
           ReturnSignatureVM.PopupTitle = "Capture Signature"
           ReturnSignatureVM.AppPermissionCode = 10070
           'Set the ShowPopup Property to display the popup window in UI.
           ReturnSignatureVM.ShowPopup = True

           ' The handler is attached to the newly created SignatureVM, so each capture attempt
           ' wires its own instance, and that instance then replaces the previous one in the
           ' property.
           AddHandler ReturnSignatureVM.SaveButtonPressed, AddressOf OnSignatureSaveButtonPressed

       End Sub

       ''' <summary>
       ''' A signature counts as captured only when it has a local file path; it is copied to the
       ''' contact only when the contact holds no return signature yet, while the flags below still
       ''' enable saving.
       ''' </summary>
       Private Sub OnSignatureSaveButtonPressed()
           'Once return signature and return agreement are set.
           If m_ReturnSignatureVM IsNot Nothing AndAlso m_ReturnSignatureVM.Signature IsNot Nothing AndAlso Not String.IsNullOrEmpty(m_ReturnSignatureVM.Signature.LocalFilePath) Then
               ' Ensures there is a contact object to hold the signature when no issuance was
               ' loaded.
               If m_BreastPumpIssuanceContact Is Nothing Then m_BreastPumpIssuanceContact = New BreastPumpIssuanceContact()
               If m_BreastPumpIssuanceContact IsNot Nothing Then
                   If m_BreastPumpIssuanceContact.ReturnSignature Is Nothing Then m_BreastPumpIssuanceContact.ReturnSignature = m_ReturnSignatureVM.Signature
                   IsSignatureCaptured = True
                   PageIsDirty = True
               Else
                   IsSignatureCaptured = False
               End If
           End If

       End Sub
       Private m_ViewSignatureVM As ViewSignature
       Public Property ViewSignatureVM As ViewSignature
           Get
               Return m_ViewSignatureVM
           End Get
           Set(value As ViewSignature)
               m_ViewSignatureVM = value
               ClearValidationErrors("ViewSignatureVM")
               RaisePropertyChanged("ViewSignatureVM")
           End Set
       End Property
       Private m_IsSignatureCaptured As Boolean
       ''' <summary>
       ''' The setter also notifies IsSaveEnabled because that value is derived from this flag.
       ''' </summary>
       Public Property IsSignatureCaptured As Boolean
           Get
               Return m_IsSignatureCaptured
           End Get
           Set(value As Boolean)
               m_IsSignatureCaptured = value
               RaisePropertyChanged("IsSignatureCaptured", "IsSaveEnabled")
           End Set
       End Property
       Public ReadOnly Property ViewSignatureCommand As ICommand
           Get
               Return New RelayCommand(AddressOf OnViewSignature)
           End Get
       End Property

       Private Sub OnViewSignature(e As Object)

           ' Shows the signature stored on the contact, so a contact must have been loaded, or
           ' created by a signature capture, before this command runs.
           ViewSignatureVM = New ViewSignature(m_BreastPumpIssuanceContact.ReturnSignature, False) 'Set displaySignerName is false, because no need to show SignerName in View Signature Window.
           ViewSignatureVM.PopupTitle = "View Signature"
           ViewSignatureVM.ShowPopup = True
       End Sub



#End Region

#Region "Methods"

       ''' <summary>
       ''' The ISavable entry points delegate to the return-specific methods, so the framework and
       ''' the screen's own save command share one validation and save path.
       ''' </summary>
       Public Function Validate() As Boolean Implements ISavable.Validate
           Return ValidateReturn()
       End Function
       Public Function Save() As Boolean Implements ISavable.Save
           Return SaveReturn()
       End Function
       ''' <summary>
       ''' Adds errors for a missing date or a signature view model that was never set, without
       ''' clearing earlier ones; the result reflects every error currently held, including a
       ''' future-date error from ValidateDate.
       ''' </summary>
       Public Function ValidateReturn() As Boolean
           If Not ActualReturnDate.HasValue Then
               AddValidationError("ActualReturnDate", StringTable.BreastPumpIssuance.ActualReturnDateRequired, MessageType.Erratum)
           End If
           If m_ReturnSignatureVM Is Nothing Then
               AddValidationError("ReturnSignatureVM", StringTable.BreastPumpIssuance.SignatureRequired, MessageType.Erratum)
           End If

           ' The error summary is shown exactly when validation fails and hidden once it passes.
           IsValidationErrorSummaryVisible = Not IsValid

           Return IsValid
       End Function

#End Region

#Region "Private Functions"

       Private Sub Initialize()
           m_Individual = ParticipantServicesNavigationManager.Current.CurrentIndividual
           'Get the Active Cert Details to get ExpectedReturnDate
           m_ActiveCertDetails = BreastPumpIssuanceContact.GetActiveCertificationDetails(m_Individual.ID)
           'If a loaner pump is returned on final day of the cert period and overdue this is the only time this field is displayed. 
           m_ExpectedReturnDate = If(m_ActiveCertDetails IsNot Nothing, m_ActiveCertDetails.EndDate, TormevoDate.Today)

           LoadBreastPumpIssuanceContact()
       End Sub

       ''' <summary>
       ''' Reloads from scratch: the contact is reset first so that a failed search leaves the
       ''' screen with no contact and empty dates.
       ''' </summary>
       Public Sub LoadBreastPumpIssuanceContact()
           m_BreastPumpIssuanceContact = Nothing
           Dim BPContactList As List(Of BreastPumpIssuanceContact) = BreastPumpIssuanceContact.GetBreastPumpIssuanceContact(m_Individual.ID).ToList()
           If BPContactList.Any() Then
               ' Candidates are breast pump contacts with no actual return date whose transaction
               ' is a breast pump issuance; FirstOrDefault yields one of them or Nothing.
               Dim BreastPumpIssuanceContact As BreastPumpIssuanceContact = BPContactList.Where(Function(x) x.ProductTypeID = ProductTypes.Breast_Pump AndAlso Not x.ActualReturnDate.HasValue AndAlso x.InventoryTransaction.ctTransactionTypeID = TransactionTypes.Breast_Pump_Issuance).OrderByDescending(Function(x) x.IssuedDate).OrderBy(Function(x) x.ID).FirstOrDefault()
               If (BreastPumpIssuanceContact IsNot Nothing) Then
                   Dim ActiveInventoryTransactionList As IList(Of InventoryTransaction) = InventoryTransaction.GetInventoryTransactionByItemID(BreastPumpIssuanceContact.InventoryTransaction.ItemID)
                   ' Takes all transactions for the same item and keeps the latest of type 18 by
                   ' transaction time.
                   TransferInventoryTransaction = ActiveInventoryTransactionList.Where(Function(x) x.ctTransactionTypeID = 18).OrderByDescending(Function(x) x.TransactionDatetime).FirstOrDefault()
                   ' Example: for an issuance on 1 March, a type-18 transaction on 5 March
                   ' replaces the contact's transaction and its ID, so quantity, warehouse, item
                   ' and serial number below come from it; one dated 28 February is ignored.
                   If TransferInventoryTransaction IsNot Nothing AndAlso TransferInventoryTransaction.TransactionDatetime > BreastPumpIssuanceContact.InventoryTransaction.TransactionDatetime Then
                       ' The item is loaded explicitly so later reads of InventoryTransaction.Item
                       ' on the contact are filled.
                       TransferInventoryTransaction.Item = Model.Item.GetItem(TransferInventoryTransaction.ItemID)
                       BreastPumpIssuanceContact.InventoryTransaction = TransferInventoryTransaction
                       BreastPumpIssuanceContact.InventoryTransactionID = TransferInventoryTransaction.ID
                   End If
                   m_BreastPumpIssuanceContact = BreastPumpIssuanceContact
                   ' Read after the possible replacement, so the detail belongs to whichever
                   ' transaction the contact now holds.
                   Dim ItemDetail As InventoryTransactionDetail = InventoryTransactionDetail.GetInventoryTransactionDetailByInventoryTransactionID(BreastPumpIssuanceContact.InventoryTransactionID)
                   If ItemDetail IsNot Nothing Then
                       m_Quantity = ItemDetail.Quantity
                   End If
                   Dim WarehouseID As Integer = BreastPumpIssuanceContact.InventoryTransaction.WarehouseID
                   ' A warehouse ID of 0 or less falls back to the warehouse the user is logged
                   ' into.
                   TransactionWarehouse = If(WarehouseID > 0, Warehouse.GetWarehouse(WarehouseID), Warehouse.GetLoggedInWarehouse())
                   TransactionItem = BreastPumpIssuanceContact.InventoryTransaction.Item
                   ' Set through the property so the view is notified of the serial number.
                   SerialNumber = BreastPumpIssuanceContact.InventoryTransaction.Item.WICSerialNumber
                   IssuedDate = BreastPumpIssuanceContact.IssuedDate
                   If BreastPumpIssuanceContact.ExpectedReturnDate IsNot Nothing Then
                       ' An expected return date on the contact takes precedence over the
                       ' certification end date set in Initialize.
                       m_ExpectedReturnDate = BreastPumpIssuanceContact.ExpectedReturnDate
                   End If
                   If BreastPumpIssuanceContact.ActualReturnDate IsNot Nothing Then
                       m_ActualReturnDate = BreastPumpIssuanceContact.ActualReturnDate
                   Else
                       ' The default of today counts as a chosen date, so after load only the
                       ' signature is still needed to save.
                       m_ActualReturnDate = TormevoDate.Today
                       IsActualReturnDateChanged = True
                   End If
               End If
           End If
           If (m_BreastPumpIssuanceContact Is Nothing) Then
               m_ActualReturnDate = Nothing
               m_ExpectedReturnDate = Nothing
           End If
       End Sub

       ''' <summary>
       ''' This method simply goes back to the previous view.
       ''' </summary>
       ''' <param name="NavigateTo"></param>
       ''' <remarks></remarks>
       Private Sub OnCancel(NavigateTo As Object)
           EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
       End Sub
       ''' <summary>
       ''' Saves the return.
       ''' </summary>
       ''' <param name="NavigateTo"></param>
       ''' <remarks></remarks>
       Private Sub OnSave(NavigateTo As Object)
           SaveReturn()

       End Sub

       ''' <summary>
       ''' Builds a preview of the return agreement: it picks the template matching the
       ''' communication type's management level, mail-merges it for this individual and family, and
       ''' parses the merged text as XAML.
       ''' </summary>
       Private Sub OnReturnAgreement(NavigateTo As Object)
           Dim _type As New Model.CommunicationType
           Dim _template As New CommunicationTemplate
           Dim _content As New List(Of CommunicationTemplateContent)

           _type = Model.CommunicationType.GetCommunicationTypeByID(Model.CommunicationType.Types.BreastPumpReturnAgreement)
           Dim _templateID As Integer
           Dim _temps As List(Of CommunicationTemplate) = CommunicationTemplate.GetCommunicationTemplatesByTemplateEnumID(CommTemplateEnum.BreastPumpReturnAgreement, _type.ID)

           'Returns or sets the template managerID that tells what level the
           'template is at. <p>
           '1 - state level, 2 - local agency level, 3 - clinic level (or higher) <p>
           'Used to determine who has access to modify the template in the UI.

           Select Case _type.TemplateManagerID
               Case 1
                   ' Level 1 takes the template with neither local agency nor clinic set.
                   _template = _temps.Where(Function(_temp) _temp.LocalAgencyID Is Nothing And _temp.ClinicID Is Nothing).FirstOrDefault()
                   _content = CommunicationTemplate.GetCommunicationTemplateContentList(_templateID)
               Case 2
                   ' Level 2 matches the selected local agency with no clinic set.
                   _template = _temps.Where(Function(_temp) _temp.LocalAgencyID = AppUser.SelectedLocalAgency.ID And _temp.ClinicID Is Nothing).FirstOrDefault()
                   _content = CommunicationTemplate.GetCommunicationTemplateContentList(_templateID)
               Case 3
                   ' Level 3 matches the selected clinic only; with no match FirstOrDefault gives
                   ' Nothing, and any other level leaves the empty template created above.
                   _template = _temps.Where(Function(_temp) _temp.ClinicID = AppUser.SelectedClinicLocation.ID).FirstOrDefault
                   _content = CommunicationTemplate.GetCommunicationTemplateContentList(_templateID)
           End Select

           ' The queue carries the family, individual, clinic and agency identifiers that are
           ' handed to the mail merge along with the chosen template.
           Dim _queue As New CommunicationQueue With {
               .FamilyID = m_Individual.FamilyID,
               .CommunicationTypeID = _type.ID,
               .TemplateEnumID = CommTemplateEnum.BreastPumpReturnAgreement,
               .IndividualID = m_Individual.ID,
               .ctCommunicationTemplateTypeID = CInt(Lookup.Lookup.Lookups.TemplateType.Clinic),
               .ClinicID = AppUser.SelectedClinicLocation.ID,
               .LocalAgencyID = AppUser.SelectedClinicLocation.LocalAgencyID,
               .StateAgencyID = 1
               }

           Dim _stringContent As String = CommunicationModule.FamilyCommunicationMailMerge(_queue, _template, Nothing, Nothing, Nothing)
           Dim _stringReader As StringReader = New StringReader(_stringContent)
           Dim _xmlReader As System.Xml.XmlReader = XmlReader.Create(_stringReader)
           ' TryCast gives Nothing when the merged XAML root is not a FlowDocument, and that
           ' Nothing is passed on to the preview.
           Dim _doc As FlowDocument = TryCast(XamlReader.Load(_xmlReader), FlowDocument)

           ' Assigning through the property notifies the view before ShowPopup opens the preview.
           RightsandResponsibilitiesVM = New PrintPreviewTemplate(_doc)
           RightsandResponsibilitiesVM.ShowPopup = True

       End Sub

       ''' <summary>
       ''' Creates new Inventory Transaction and updates BreastPumpIssuanceContact with ActualReturnDate and InventoryTransaction.
       ''' </summary>
       ''' <remarks></remarks>
       Private Function SaveReturn() As Boolean
           ' Nothing is saved without a loaded contact or when validation fails; the function then
           ' only reports validity and the dirty state.
           If m_BreastPumpIssuanceContact IsNot Nothing AndAlso ValidateReturn() Then
               Dim _InventoryTransaction As InventoryTransaction = New InventoryTransaction
               Try
                   'Save return signatures
                   If m_BreastPumpIssuanceContact.ReturnSignature IsNot Nothing Then
                       ' The signature image is stored through FileService first; only when that
                       ' succeeds is the signature record saved and its ID linked to the contact.
                       Dim fileSaved As Boolean = FileService.Current.SaveFile(Of Signature)(m_BreastPumpIssuanceContact.ReturnSignature)
                       If fileSaved Then
                           m_BreastPumpIssuanceContact.ReturnSignature = Signature.SaveOrUpdateSignature(m_BreastPumpIssuanceContact.ReturnSignature)
                           m_BreastPumpIssuanceContact.ReturnSignatureID = m_BreastPumpIssuanceContact.ReturnSignature.ID
                       End If
                   End If

                   ' The type is read before the contact's transaction is replaced below, so the
                   ' success message reflects the transaction that was loaded.
                   Dim _TransactionType As TransactionType = m_BreastPumpIssuanceContact.InventoryTransaction.TransactionType
                   'First create a new Inventory Transaction 
                   If m_BreastPumpIssuanceContact.InventoryTransaction.WarehouseID > 0 Then
                       Dim TransactionParentID As Boolean = False
                       Dim CurrentyReservedFamilyID = 0
                       If Me.TransactionItem IsNot Nothing Then
                           ' A positive family ID means another family has reserved this item; it
                           ' is read before the return so that family can be alerted once the pump
                           ' is back in stock.
                           CurrentyReservedFamilyID = InventoryTransaction.GetCurrentlyReservedFamilyID(Me.TransactionItem.ID)
                           TransactionParentID = CurrentyReservedFamilyID > 0
                       End If

                       If Me.TransferTransactionWarehouse IsNot Nothing Then
                           'Return to the Transfer Warehouse
                           _InventoryTransaction = Me.TransferTransactionWarehouse.ReturnBreastPumpToInventory(_TransactionType, Me.TransferInventoryTransaction.Item, m_Quantity, TransactionParentID, Me.ActualReturnDate)
                       Else
                           'Return to the Transaction Warehouse
                           _InventoryTransaction = Me.TransactionWarehouse.ReturnBreastPumpToInventory(_TransactionType, Me.TransactionItem, m_Quantity, TransactionParentID, Me.ActualReturnDate)
                       End If

                       ' The alert is raised only when the return actually produced a transaction.
                       If TransactionParentID AndAlso _InventoryTransaction IsNot Nothing Then
                           CreateAlertForFamily(CurrentyReservedFamilyID)
                       End If
                   End If
                   ' Changed comments are saved, and only on success is their thread ID linked to
                   ' the contact, so the next load reopens the same thread.
                   If Me.ThreadedCommentsVM.PageIsDirty Then
                       If Me.ThreadedCommentsVM.SaveCommentThread(False) Then
                           m_BreastPumpIssuanceContact.ReturnCommentThreadID = Me.ThreadedCommentsVM.CommentThreadID
                       End If
                   End If

                   m_BreastPumpIssuanceContact.InventoryTransaction.TransactionType.ID = _TransactionType.ID
                   m_BreastPumpIssuanceContact.ActualReturnDate = ActualReturnDate
                   ' The contact is given the return date and the new transaction reloaded by ID,
                   ' so it holds the stored record rather than the object returned by the
                   ' warehouse call.
                   m_BreastPumpIssuanceContact.InventoryTransaction = InventoryTransaction.GetInventoryTransaction(_InventoryTransaction.ID)

                   ' Persists the updated contact against the current individual.
                   Dim result As Integer = m_BreastPumpIssuanceContact.AddorUpdateBreastPumpIssuanceContact(m_Individual.ID)
                   ' An issuance transaction gets the save message; any other type, such as one
                   ' substituted during load, gets the update message.
                   If _TransactionType.ID = TransactionTypes.Breast_Pump_Issuance Then
                       PostStatusMessage(StringTable.BreastPumpIssuance.BreastPumpReturnSaveSuccess)
                   Else
                       PostStatusMessage(StringTable.BreastPumpIssuance.BreastPumpReturnUpdateSucess)
                   End If

                   'Delete temp signature file.
                   Dim isoFile As IsolatedStorageFile = FileStorage.GetIsolatedStorageFile()
                   ' The temporary signature file is removed only after the contact has been
                   ' saved, so a failure earlier leaves it in place for a retry.
                   If m_BreastPumpIssuanceContact.ReturnSignature IsNot Nothing AndAlso (Not String.IsNullOrEmpty(m_BreastPumpIssuanceContact.ReturnSignature.LocalFilePath) OrElse m_BreastPumpIssuanceContact.ReturnSignature.LocalFilePath IsNot Nothing) Then
                       If isoFile.FileExists(m_BreastPumpIssuanceContact.ReturnSignature.LocalFilePath) Then
                           isoFile.DeleteFile(m_BreastPumpIssuanceContact.ReturnSignature.LocalFilePath)
                       End If
                   End If

                   ' Clearing both flags makes the final return True and disables saving before
                   ' navigating back.
                   PageIsDirty = False
                   IsActualReturnDateChanged = False
                   EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
               Catch ex As Exception
                   ' On any exception the page stays open with its dirty state unchanged, so the
                   ' function returns False.
                   PostStatusMessage(StringTable.BreastPumpIssuance.ErrorOnSave)
               End Try
           End If
           ' Example: a successful save leaves PageIsDirty False and IsValid True, giving True; a
           ' missing signature keeps IsValid False, giving False.
           Return Me.IsValid AndAlso Not Me.PageIsDirty
       End Function

       ''' <summary>
       ''' Builds and saves a family-level alert with no individual and no template, active from
       ''' today, whose text names the item and serial number; TransactionItem must be set before
       ''' calling.
       ''' </summary>
       Public Sub CreateAlertForFamily(FamilyID As Integer)
           ' Example: an item named Pump with serial S1 is shown as "Pump (Serial # S1)" inside
           ' the reserved-item message.
           Dim ItemDisplay As String = String.Format("{0} (Serial # {1})", Me.TransactionItem.Name, Me.TransactionItem.WICSerialNumber)
           Dim AlertText As String = String.Format(StringTable.Family.InformationMessages.ReservedItemAvailable, ItemDisplay)
           Dim FamilyAlert As AlertFamily = New AlertFamily
           FamilyAlert.AlertTemplateID = Nothing
           FamilyAlert.AlertTemplate = Nothing
           FamilyAlert.Title = "Reserved Item Available"
           FamilyAlert.Text = AlertText
           FamilyAlert.StartDate = TormevoDate.Today
           FamilyAlert.IsActive = True
           FamilyAlert.FamilyID = FamilyID
           FamilyAlert.IsDismissed = False
           FamilyAlert.IndividualID = Nothing
           FamilyAlert.Save()
       End Sub

       ''' <summary>
       ''' Validate the Actual Return Date field
       ''' </summary>
       ''' <param name="PropertyName"></param>
       ''' <param name="SelectedDate"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Private Function ValidateDate(ByVal PropertyName As String, ByVal SelectedDate As Nullable(Of DateTime)) As Boolean
           ' Only ActualReturnDate is checked: a date after TormevoDate.Today gets an error, while
           ' today or earlier passes; other property names only refresh the summary and return
           ' overall validity.
           If PropertyName = "ActualReturnDate" Then
               If SelectedDate.HasValue AndAlso SelectedDate.Value > TormevoDate.Today Then
                   AddValidationError("ActualReturnDate", StringTable.BreastPumpIssuance.ActualReturnDateShouldNotBeFutureDate, MessageType.Erratum)
               End If
           End If

           IsValidationErrorSummaryVisible = Not IsValid

           Return IsValid
       End Function

       ''' <summary>
       ''' Check if the Date changed
       ''' </summary>
       ''' <param name="Date1"></param>
       ''' <param name="Date2"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Private Function IsDateChanged(ByVal Date1 As Nullable(Of DateTime), ByVal Date2 As Nullable(Of DateTime)) As Boolean

           ' Compares date parts only. Example: 3 May 09:00 against 3 May 17:00 is unchanged, 3
           ' May against 4 May is changed, Nothing against 3 May is changed, and Nothing against
           ' Nothing is unchanged.
           If Date1.HasValue AndAlso Date2.HasValue Then
               If DateTime.Compare(Date1.Value.Date, Date2.Value.Date) <> 0 Then
                   Return True
               End If
           ElseIf Date1.HasValue <> Date2.HasValue Then
               Return True
           End If

           Return False

       End Function
#End Region


#Region " Unload "

       ''' <summary>
       ''' Handle any changes needed on unload here, like: stopping timers; unsubscribing from events; etc.
       ''' </summary>
       ''' <remarks></remarks>
       Public Overrides Sub Unload()
           ' On leaving the page, the temporary signature file is deleted only when a contact
           ' holds a return signature with a local path; a file already removed by a save is
           ' skipped by the FileExists check.
           If m_BreastPumpIssuanceContact Is Nothing OrElse m_BreastPumpIssuanceContact.ReturnSignature IsNot Nothing Then
               Dim isoFile As IsolatedStorageFile = FileStorage.GetIsolatedStorageFile()
               If m_BreastPumpIssuanceContact IsNot Nothing Then
                   If Not m_BreastPumpIssuanceContact.ReturnSignature.LocalFilePath Is Nothing Then
                       'Delete temp signature file.
                       If isoFile.FileExists(m_BreastPumpIssuanceContact.ReturnSignature.LocalFilePath) Then
                           isoFile.DeleteFile(m_BreastPumpIssuanceContact.ReturnSignature.LocalFilePath)
                       End If
                   End If
               End If
           End If
           ' Base cleanup runs after the signature file has been handled.
           MyBase.Unload()
       End Sub

#End Region


   End Class
