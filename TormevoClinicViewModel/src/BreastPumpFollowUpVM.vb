' Loads the current individual's open breast pump issuance contact and lets the user edit its
' follow-up date, expected return date and comments, then save them. The constructor calls
' Initialize, which sets default dates from the active certification and today, then
' LoadBreastPumpIssuanceContact, which replaces those defaults with the stored values or clears
' them when no open contact exists. The date setters validate the new value and mark the page
' dirty, and events from the comment thread also set the dirty flag. Saving goes through
' SaveCommand or ISavable.Save into SaveFollowUp, which checks the serial number, saves the
' comments first, copies the dates and persists the contact.
Imports Tormevo.Model
Public Class BreastPumpFollowUpVM
    Inherits ViewModelBase
    Implements ISavable

#Region " Private Variable"
    ''' <summary>
    ''' Read only in Initialize, where it supplies the default expected return date.
    ''' </summary>
    Private m_ActiveCertDetails As Model.CertificationDetail
    Private m_FollowUpDate As Date?
    Private m_ExpectedReturnDate As Date?
    Private m_BreastPumpIssuanceContact As BreastPumpIssuanceContact
    Private m_Individual As Model.Individual
    Private m_IssuedDate As Date?
    Private m_ProductTypeName As String
    Private m_BreastPumpStatusName As String
    Private m_SerialNumber As String

    ''' <summary>
    ''' Created lazily by the ThreadedCommentsVM property; do not read this field directly before
    ''' that property has been accessed.
    ''' </summary>
    Private m_ThreadedCommentsVM As ThreadedComments
#End Region

#Region "Properties"
    Public Property SerialNumber As String
        Get
            Return m_SerialNumber
        End Get
        Set(value As String)
            m_SerialNumber = value
            RaisePropertyChanged("SerialNumber")
        End Set
    End Property
    Public Property ProductTypeName As String
        Get
            Return m_ProductTypeName
        End Get
        Set(value As String)
            m_ProductTypeName = value
            RaisePropertyChanged("ProductTypeName")
        End Set
    End Property
    Public Property BreastPumpStatusName As String
        Get
            Return m_BreastPumpStatusName
        End Get
        Set(value As String)
            m_BreastPumpStatusName = value
            RaisePropertyChanged("BreastPumpStatusName")
        End Set
    End Property

    Public Property IssuedDate As Date?
        Get
            Return m_IssuedDate
        End Get
        Set(value As Date?)
            m_IssuedDate = value
            RaisePropertyChanged("IssuedDate")
        End Set
    End Property


    Public Property FollowUpDate As Date?
        Get
            Return m_FollowUpDate
        End Get
        Set(value As Date?)
            ' IsDateChanged compares only the date parts, so setting the same day again does
            ' nothing here, but the notification below still fires.
            If IsDateChanged(value, m_FollowUpDate) Then
                m_FollowUpDate = value
                ClearValidationErrors("FollowUpDate")
                ' Clearing the date removes its errors without marking the page dirty, and a past
                ' date adds an error while leaving the dirty flag as it was.
                If m_FollowUpDate.HasValue AndAlso ValidateDate("FollowUpDate", value) Then
                    PageIsDirty = True
                End If
            End If
            RaisePropertyChanged("FollowUpDate")
        End Set
    End Property

    Public Property ExpectedReturnDate As Date?
        Get
            Return m_ExpectedReturnDate
        End Get
        Set(value As Date?)
            If IsDateChanged(value, m_ExpectedReturnDate) Then
                m_ExpectedReturnDate = value
                ClearValidationErrors("ExpectedReturnDate")
                If m_ExpectedReturnDate.HasValue AndAlso ValidateDate("ExpectedReturnDate", value) Then
                    PageIsDirty = True
                End If
            End If
            RaisePropertyChanged("ExpectedReturnDate")
        End Set
    End Property
    ReadOnly Property BreastPumpFollowUpHelpLink() As String
        Get
            Return Help.Breast_Pump_Follow_Up
        End Get
    End Property

    ReadOnly Property IsBPContactFound As Boolean
        Get
            'True if contact found 
            Return Not m_BreastPumpIssuanceContact Is Nothing
        End Get
    End Property

#End Region
    Public Sub New()
        Me.ListenforErrorChanges = True
        ' Initialize writes backing fields rather than properties, so loading neither validates
        ' nor marks the page dirty.
        Initialize()
    End Sub

    ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            ' Built on first access, so the comment event handlers are attached only once. The
            ' thread is loaded from the contact's FollowUpCommentThreadID when one exists;
            ' otherwise a new empty thread is used.
            If m_ThreadedCommentsVM Is Nothing Then
                If (Not m_BreastPumpIssuanceContact Is Nothing) AndAlso (m_BreastPumpIssuanceContact.FollowUpCommentThreadID.HasValue) Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = m_BreastPumpIssuanceContact.FollowUpCommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
        If m_ThreadedCommentsVM IsNot Nothing Then
            ' Comment changes can only set the page dirty, never clean it, and they are ignored
            ' when no contact was loaded.
            If m_ThreadedCommentsVM.PageIsDirty And IsBPContactFound() Then
                PageIsDirty = m_ThreadedCommentsVM.PageIsDirty
            End If
        End If
    End Sub


    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            ' A new command is built on each get. It can run only while SerialNumber is
            ' non-Nothing, which LoadBreastPumpIssuanceContact sets when it finds a contact.
            Return New RelayCommand(AddressOf OnFollowUpSave, (Function() (SerialNumber IsNot Nothing)))
        End Get
    End Property

    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    Public Function Validate() As Boolean Implements ISavable.Validate

    End Function
    Public Function Save() As Boolean Implements ISavable.Save
        ' Save breast pump contact 
        Return SaveFollowUp()
    End Function

    Private Sub Initialize()

        'Set Context Variables
        m_Individual = ParticipantServicesNavigationManager.Current.CurrentIndividual
        'Active certification of the participant
        m_ActiveCertDetails = BreastPumpIssuanceContact.GetActiveCertificationDetails(m_Individual.ID)
        'Default end date
        m_ExpectedReturnDate = If(Not m_ActiveCertDetails Is Nothing, m_ActiveCertDetails.EndDate, TormevoDate.Today)
        'Default FollowUp date to Today
        m_FollowUpDate = TormevoDate.Today
        'Load Breast Pump Contact
        LoadBreastPumpIssuanceContact()
    End Sub
    ''' <summary>
    ''' Chooses the most recently issued breast pump contact that has not been returned and whose
    ''' transaction is an issuance. For example, if one pump was issued and returned and a later one
    ''' is still out, the later one is chosen.
    ''' </summary>
    Sub LoadBreastPumpIssuanceContact()
        m_BreastPumpIssuanceContact = Nothing
        Dim allBPContacts = BreastPumpIssuanceContact.GetBreastPumpIssuanceContact(m_Individual.ID).ToList()
        If allBPContacts.Any() Then
            Dim bpContact As BreastPumpIssuanceContact = (From x In allBPContacts
                                                         Where (x.ProductTypeID = ProductTypes.Breast_Pump AndAlso Not x.ActualReturnDate.HasValue AndAlso x.InventoryTransaction.ctTransactionTypeID = TransactionTypes.Breast_Pump_Issuance)
                                                         Order By x.IssuedDate Descending).FirstOrDefault()
            If Not bpContact Is Nothing Then
                m_BreastPumpIssuanceContact = bpContact
                Dim transType As Model.Lookup.TransactionType = m_BreastPumpIssuanceContact.InventoryTransaction.TransactionType
                m_SerialNumber = m_BreastPumpIssuanceContact.InventoryTransaction.Item.WICSerialNumber
                ' Stored dates override the defaults from Initialize only when they have values.
                If (bpContact.FollowUpDate.HasValue) Then Me.m_FollowUpDate = bpContact.FollowUpDate
                If (bpContact.ExpectedReturnDate.HasValue) Then Me.m_ExpectedReturnDate = bpContact.ExpectedReturnDate
                m_IssuedDate = m_BreastPumpIssuanceContact.IssuedDate
                m_ProductTypeName = m_BreastPumpIssuanceContact.ProductType.Name
                m_BreastPumpStatusName = If(transType.ID = CType(TransactionTypes.Breast_Pump_Issuance, Integer),
                m_BreastPumpIssuanceContact.InventoryTransaction.ctTransactionTypeID.ToString(), transType.Name)
            End If
        End If
        ' When no open contact is found, both dates are Nothing, IsBPContactFound is False and
        ' SaveFollowUp persists nothing.
        If m_BreastPumpIssuanceContact Is Nothing Then
            m_FollowUpDate = Nothing
            m_ExpectedReturnDate = Nothing
        End If
    End Sub

    Private Sub OnFollowUpSave(NavigateTo As Object)
        SaveFollowUp()
    End Sub

    Private Sub OnCancel(NavigateTo As Object)
        ' Navigates back without saving, so unsaved edits are discarded.
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Function ValidateDate(PropertyName As String, SelectedDate As Date?) As Boolean
        Select Case PropertyName
            Case "FollowUpDate"
                ' A date equal to today passes and yesterday adds an error, because only dates
                ' strictly before today fail.
                If SelectedDate.HasValue AndAlso SelectedDate.Value < TormevoDate.Today Then
                    AddValidationError("FollowUpDate", StringTable.BreastPumpIssuance.FollowUpDateShouldBeFutureDate, MessageType.Erratum)
                End If
            Case "ExpectedReturnDate"
                If SelectedDate.HasValue AndAlso SelectedDate.Value < TormevoDate.Today Then
                    AddValidationError("ExpectedReturnDate", StringTable.BreastPumpIssuance.ExpectedReturnDateShouldBeFutureDate, MessageType.Erratum)
                End If
        End Select
        ' IsValid covers every recorded error, not just this property's, so an existing
        ' SerialNumber error makes this return False too.
        IsValidationErrorSummaryVisible = Not Me.IsValid
        Return Me.IsValid
    End Function

    Private Function ValidateFollowUp() As Boolean
        ' Only SerialNumber errors are reset here, so a pending past-date error still blocks the
        ' save.
        ClearValidationErrors("SerialNumber")
        'WL- 401 Breast pump serial number should not be empty
        If SerialNumber Is Nothing Then AddValidationError("SerialNumber", StringTable.BreastPumpIssuance.SerialNumberEmpty, MessageType.Erratum)
        IsValidationErrorSummaryVisible = Not IsValid
        Return IsValid
    End Function

    'Breast Pump Follow up
    Private Function SaveFollowUp() As Boolean
    
        If m_BreastPumpIssuanceContact IsNot Nothing AndAlso ValidateFollowUp() Then
            ' The comment thread is saved first so that its ID can be stored on the contact before
            ' the contact is persisted.
            If ThreadedCommentsVM.PageIsDirty Then
                If ThreadedCommentsVM.SaveCommentThread(False) Then
                    m_BreastPumpIssuanceContact.FollowUpCommentThreadID = ThreadedCommentsVM.CommentThreadID
                End If
            End If

            ' A date left as Nothing does not clear the value already stored on the contact.
            If (ExpectedReturnDate.HasValue) Then m_BreastPumpIssuanceContact.ExpectedReturnDate = ExpectedReturnDate
            If (FollowUpDate.HasValue) Then m_BreastPumpIssuanceContact.FollowUpDate = FollowUpDate
            Try
                m_BreastPumpIssuanceContact.AddorUpdateBreastPumpIssuanceContact(m_Individual.ID)
                PostStatusMessage(StringTable.BreastPumpIssuance.BreastPumpFollowUpSaveSuccess)
                PageIsDirty = False
            Catch
                ' On failure PageIsDirty stays True, so the function returns False.
                PostStatusMessage(StringTable.BreastPumpIssuance.ErrorOnSave)
            End Try
        End If
        ' A successful save returns True because the page is valid and clean. It also returns True
        ' when nothing was persisted, for example when no contact exists, as long as the page is
        ' valid and not dirty.
        Return Me.IsValid AndAlso Not Me.PageIsDirty
    End Function

    ''' <summary>
    ''' For example, the same day at two different times gives False, one value Nothing and the
    ''' other set gives True, and both Nothing gives False.
    ''' </summary>
    Private Function IsDateChanged(Date1 As Date?, Date2 As Date?) As Boolean
        If Date1.HasValue AndAlso Date2.HasValue Then
            If Date1.Value.Date <> Date2.Value.Date Then
                Return True
            End If
        ElseIf Date1.HasValue <> Date2.HasValue Then
            Return True
        End If
        Return False
    End Function
End Class
