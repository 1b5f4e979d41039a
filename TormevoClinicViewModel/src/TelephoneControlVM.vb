' Presents the telephone list of one owner (a family, a regional area contact person, a local
' agency contact person or a clinic contact person) as an editable collection of phone view
' models, and keeps that owner's model in step with it. A constructor picks the owner and sets one
' mode flag. The collection is then filled from the model and only afterwards watched, so later
' adds and removals reach the owner's telephone list and mark the page dirty. Each phone is wired
' to duplicate-number and SMS callbacks. The primary phone is tracked on both the owner and the
' phone, and validation and dirty state roll up from the phones.
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

''' <summary>
''' Each constructor sets exactly one of the four m_Is...Collection flags and assigns only the
''' matching owner field, leaving the other three Nothing. Every method branches on those flags.
''' </summary>
Public Class TelephoneControlVM
    Inherits ViewModelBase
    Private m_PhoneNumbersVM As ObservableCollection(Of FamilyTelephoneVM)
    Private m_SelectedTelephoneDetailIndex As Integer
    Private m_Family As Tormevo.Model.Family
    ''' <summary>
    ''' Holds the phone chosen for deletion from the moment the confirmation prompt opens until its
    ''' callback runs.
    ''' </summary>
    Private _DelPhone As FamilyTelephoneVM
    Private m_RegionalAreaContactPerson As Tormevo.Model.RegionalAreaContactPerson
    Private m_LocalAgencyContactPerson As Tormevo.Model.LocalAgencyContactPerson
    Private m_ClinicContactPerson As Tormevo.Model.ClinicContactPerson
    Private m_IsFamilyTelephonesCollection As Boolean
    Private m_IsLocalAgencyContactPersonTelephonesCollection As Boolean
    Private m_IsRegionalAreaContactPersonCollection As Boolean
    Private m_IsClinicContactPersonTelephonesCollection As Boolean
    Private m_CellPhoneCarriers As IList(Of Tormevo.Clinic.ViewModel.Lookup.CellPhoneCarrier)()
    'Making IsDoNotCallVisible, IsSMSVisible, IsAutoDialVisible Optional section for Clinic Staff, Farm worker, Emergency contact person
    Private m_IsAutoDialVisible As Boolean = True
    Private m_IsSMSVisible As Boolean
    Private m_IsPreferredMethodOfContactPhone As Boolean
    Private m_IsDoNotCallVisible As Boolean = True


    ''' <summary>
    ''' Family mode shows the SMS column, while auto-dial and do-not-call stay visible through their
    ''' field defaults. The mode flag and owner must be set before InitializePhoneDetails, because
    ''' it reads them. Primary flags can only be applied once the collection exists.
    ''' </summary>
    Sub New(ByVal family As Tormevo.Model.Family)

        Me.ListenforErrorChanges = True
        m_IsFamilyTelephonesCollection = True
        Me.IsSMSVisible = True
        m_Family = family
        InitializePhoneDetails()
        SetPrimaryTelephoneFlag()
    End Sub
    ''' <summary>
    ''' This and the two contact-person constructors below hide auto-dial and do-not-call. They
    ''' never set IsSMSVisible, so it stays False from the field default.
    ''' </summary>
    Sub New(ByVal raContactPerson As RegionalAreaContactPerson)

        Me.ListenforErrorChanges = True
        Me.IsDoNotCallVisible = False
        Me.IsAutoDialVisible = False
        m_IsRegionalAreaContactPersonCollection = True
        m_RegionalAreaContactPerson = raContactPerson
        InitializePhoneDetails()
        SetPrimaryTelephoneFlag()
    End Sub
    Sub New(ByVal LocalAgnecyContactPerson As LocalAgencyContactPerson)

        Me.ListenforErrorChanges = True
        Me.IsDoNotCallVisible = False
        Me.IsAutoDialVisible = False
        m_IsLocalAgencyContactPersonTelephonesCollection = True
        m_LocalAgencyContactPerson = LocalAgnecyContactPerson
        InitializePhoneDetails()
        SetPrimaryTelephoneFlag()
    End Sub
    Sub New(ByVal ClinicContactPerson As ClinicContactPerson)

        Me.ListenforErrorChanges = True
        Me.IsDoNotCallVisible = False
        Me.IsAutoDialVisible = False
        m_IsClinicContactPersonTelephonesCollection = True
        m_ClinicContactPerson = ClinicContactPerson
        InitializePhoneDetails()
        SetPrimaryTelephoneFlag()
    End Sub

    '// Get Set phone numbers
    Public Property PhoneNumbersVM() As ObservableCollection(Of FamilyTelephoneVM)
        Get
            Return Me.m_PhoneNumbersVM
        End Get
        Set(ByVal value As ObservableCollection(Of FamilyTelephoneVM))
            Me.m_PhoneNumbersVM = value
            RaisePropertyChanged("PhoneNumbersVM")
        End Set
    End Property

    ''' <summary>
    ''' Built lazily. Concat chains the base errors with each phone's ValidationErrors, so an empty
    ''' phone list yields only the base errors.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors() As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim errors = MyBase.ValidationErrors
            For Each vm In Me.PhoneNumbersVM
                errors = errors.Concat(vm.ValidationErrors)
            Next
            Return errors
        End Get
    End Property
    ''' <summary>
    ''' True when this view model or at least one phone view model is dirty. The loop stops at the
    ''' first dirty phone.
    ''' </summary>
    Public ReadOnly Property IsPageDirty As Boolean
        Get
            Dim anyPhoneDirty As Boolean
            'If any one Portion Phone Details is dirty then return true 
            For Each objectDetail In Me.PhoneNumbersVM
                If objectDetail.PageIsDirty Then
                    anyPhoneDirty = True
                    Exit For
                End If
            Next
            Return If(PageIsDirty = True, True, anyPhoneDirty)
        End Get
    End Property

    '// Get Set Selected telephone Index
    Public Property SelectedTelephoneDetailIndex() As Integer
        Get
            Return m_SelectedTelephoneDetailIndex
        End Get
        Set(ByVal value As Integer)
            m_SelectedTelephoneDetailIndex = value
            RaisePropertyChanged("SelectedTelephoneDetailIndex")
        End Set
    End Property

    ''' <summary>
    ''' Reads the IsPrimary flag of the phone view models, not the owner's PrimaryTelephone field.
    ''' It is false for an empty list.
    ''' </summary>
    Public ReadOnly Property HasPrimaryPhone() As Boolean
        Get
            Return PhoneNumbersVM.Any(Function(_PhoneVM) _PhoneVM.IsPrimary)
        End Get
    End Property

    Public Event OnPrimaryPhoneSelected()
    Public Event UpdateTelephonesCount()

    Public Property IsAutoDialVisible() As Boolean
        Get
            Return m_IsAutoDialVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsAutoDialVisible = value
            RaisePropertyChanged("IsAutoDialVisible")
        End Set
    End Property
    'Property for IsSMSVisible
    Public Property IsSMSVisible() As Boolean
        Get
            Return m_IsSMSVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsSMSVisible = value
            RaisePropertyChanged("IsSMSVisible")
        End Set
    End Property
    'Property for IsPreferredMethodOfContactPhone for F Code
    Public Property IsPreferredMethodOfContactPhone() As Boolean
        Get
            Return m_IsPreferredMethodOfContactPhone
        End Get
        Set(ByVal value As Boolean)
            m_IsPreferredMethodOfContactPhone = value
            RaisePropertyChanged("IsPreferredMethodOfContactPhone")
        End Set
    End Property

    Public Property IsDoNotCallVisible() As Boolean
        Get
            Return m_IsDoNotCallVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsDoNotCallVisible = value
            RaisePropertyChanged("IsDoNotCallVisible")
        End Set
    End Property
    Public ReadOnly Property PhoneTypes() As IList(Of Lookup.PhoneType)
        Get
            Return ConfigurationVM.PhoneTypes
        End Get
    End Property
    Public ReadOnly Property CellPhoneCarriers As IList(Of Tormevo.Clinic.ViewModel.Lookup.CellPhoneCarrier)
        Get
            Return ConfigurationVM.CellPhoneCarriers
        End Get
    End Property

    'Bind Vm for Primary Phone selected OR not
    Public ReadOnly Property PrimarySelectedCommand As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is created each time the property is read.
            Return New RelayCommand(AddressOf OnPrimarySelected)
        End Get
    End Property

    Public ReadOnly Property DeleteTelephoneDetailCommand As System.Windows.Input.ICommand
        Get
            ' Can execute only while the page is not read-only. The command parameter is the phone
            ' view model to delete.
            Return New RelayCommand(AddressOf OnDeleteTelephoneDetail, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Marks as primary the phone view model whose phone matches the owner's PrimaryTelephone. The
    ''' family case compares by reference; the contact-person cases compare by ID after a null
    ''' check. Flags are only set to True here, never cleared.
    ''' </summary>
    Public Sub SetPrimaryTelephoneFlag()

        If m_PhoneNumbersVM IsNot Nothing Then

            For Each each_Phone In m_PhoneNumbersVM
                If m_IsFamilyTelephonesCollection = True Then
                    If Object.ReferenceEquals(each_Phone.Phone, m_Family.PrimaryTelephone) = True Then
                        each_Phone.IsPrimary = True
                    End If
                End If
                If m_IsLocalAgencyContactPersonTelephonesCollection = True Then
                    If Not m_LocalAgencyContactPerson.PrimaryTelephone Is Nothing AndAlso m_LocalAgencyContactPerson.PrimaryTelephone.ID = each_Phone.Phone.ID Then
                        each_Phone.IsPrimary = True
                    End If
                End If
                If m_IsRegionalAreaContactPersonCollection = True Then
                    If Not m_RegionalAreaContactPerson.PrimaryTelephone Is Nothing AndAlso m_RegionalAreaContactPerson.PrimaryTelephone.ID = each_Phone.Phone.ID Then
                        each_Phone.IsPrimary = True
                    End If
                End If
                If m_IsClinicContactPersonTelephonesCollection = True Then
                    If Not m_ClinicContactPerson.PrimaryTelephone Is Nothing AndAlso m_ClinicContactPerson.PrimaryTelephone.ID = each_Phone.Phone.ID Then
                        each_Phone.IsPrimary = True
                    End If
                End If
            Next
        End If
    End Sub
    Private Sub InitializePhoneDetails()
        m_PhoneNumbersVM = New ObservableCollection(Of FamilyTelephoneVM)
        SyncPhoneDetails()
        ' The handler is attached only after the initial fill, so loading existing phones neither
        ' adds them to the owner's model a second time nor marks the page dirty.
        AddHandler CType(m_PhoneNumbersVM, INotifyCollectionChanged).CollectionChanged, AddressOf OnCollectionChanged
    End Sub
    ''' <summary>
    ''' Rebuilds the collection from the owner's current phones, wrapping each one and wiring its
    ''' callbacks before adding it. Only the branch for the mode flag that was set runs.
    ''' </summary>
    Private Sub SyncPhoneDetails()
        Me.PhoneNumbersVM.Clear()
        If m_IsClinicContactPersonTelephonesCollection = True Then
            ' Clinic contact persons hold their phones through link objects, so the Phone of each
            ' link is taken.
            For Each eachPhone In m_ClinicContactPerson.ClinicContactPersonToPhones.Select(Function(x) x.Phone)
                '' Add any new phone details to the Phone Details collection
                PhoneNumbersVM.Add(WireCurrentChangedEventHandler(New FamilyTelephoneVM(eachPhone)))
            Next
        End If
        If m_IsLocalAgencyContactPersonTelephonesCollection = True Then
            For Each eachPhone In m_LocalAgencyContactPerson.Telephones
                '' Add any new phone details to the Phone Details collection
                PhoneNumbersVM.Add(WireCurrentChangedEventHandler(New FamilyTelephoneVM(eachPhone)))
            Next
        End If
        If m_IsRegionalAreaContactPersonCollection = True Then
            For Each eachPhone In m_RegionalAreaContactPerson.Telephones
                '' Add any new phone details to the Phone Details collection
                PhoneNumbersVM.Add(WireCurrentChangedEventHandler(New FamilyTelephoneVM(eachPhone)))
            Next
        End If
        If m_IsFamilyTelephonesCollection = True Then
            If m_Family.Telephones.Count > 0 Then
                For Each eachPhone In m_Family.Telephones
                    '' Add any new phone details to the Phone Details collection
                    Dim t_vm As New FamilyTelephoneVM(eachPhone)
                    PhoneNumbersVM.Add(WireCurrentChangedEventHandler(t_vm))
                    ' Assigning Type to itself runs the Type setter on a phone that is already
                    ' wired and in the collection, so whatever that setter does runs with this
                    ' view model's handlers attached.
                    t_vm.Type = t_vm.Type
                Next
            Else
            End If
        End If

    End Sub

    ''' <summary>
    ''' Subscribes DuplicateNumber and VisibleIsSMS to the phone's events and returns the same
    ''' instance, so it can be added inline.
    ''' </summary>
    Private Function WireCurrentChangedEventHandler(ByVal _EachFamilyTelephoneVM As FamilyTelephoneVM) As FamilyTelephoneVM
        AddHandler _EachFamilyTelephoneVM.OnDuplicateNumber, AddressOf DuplicateNumber
        AddHandler _EachFamilyTelephoneVM.OnVisibleIsSMS, AddressOf VisibleIsSMS

        Return _EachFamilyTelephoneVM
    End Function

    ''' <summary>
    ''' Only a valid FamilyTelephoneVM is offered for deletion. It is kept in _DelPhone because the
    ''' user's answer arrives later, through OnDeleteConfirmation.
    ''' </summary>
    Private Sub OnDeleteTelephoneDetail(ByVal param As Object)

        If param IsNot Nothing AndAlso TypeOf (param) Is FamilyTelephoneVM AndAlso CType(param, FamilyTelephoneVM).IsValid Then
            _DelPhone = CType(param, FamilyTelephoneVM)
            Me.ShowMessageBox(StringTable.Family.InformationMessages.TelephoneDetailDeleteConfirmMessage, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnDeleteConfirmation, False)
        End If

    End Sub

    Private Sub OnDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)

        If e.Result = MessageBoxResult.Yes Then
            If _DelPhone IsNot Nothing Then
                ' Removing from the collection raises CollectionChanged, and the Remove case of
                ' OnCollectionChanged then takes the phone out of the owner's model.
                PhoneNumbersVM.Remove(_DelPhone)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirrors collection edits into the owner's model. Added phones get the duplicate and SMS
    ''' handlers and are added to the owner; removed phones are taken out. A replacement adds the
    ''' new phones before removing the old ones.
    ''' </summary>
    Private Sub OnCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)

        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                ' Phones added after construction are wired here. Phones from the initial fill
                ' were wired by WireCurrentChangedEventHandler before this handler was attached.
                For Each newItem In e.NewItems
                    Dim dvm As FamilyTelephoneVM
                    dvm = CType(newItem, FamilyTelephoneVM)
                    AddHandler dvm.OnDuplicateNumber, AddressOf DuplicateNumber
                    AddHandler dvm.OnVisibleIsSMS, AddressOf VisibleIsSMS
                Next
                For Each newItem In e.NewItems
                    If m_IsFamilyTelephonesCollection = True Then
                        Dim tvm As FamilyTelephoneVM
                        tvm = CType(newItem, FamilyTelephoneVM)
                        ' When the family's preferred method of contact has ID 4, a newly added
                        ' phone starts as do-not-call with auto-dial off, and its no-contact
                        ' fields stay editable.
                        If Not Me.m_Family.PreferredMethodOfContact Is Nothing AndAlso Me.m_Family.PreferredMethodOfContact.ID = 4 Then
                            tvm.IsAutoDial = False
                            tvm.IsDoNotCall = True
                            tvm.IsReadOnlyNoContact = False
                        End If

                        Me.m_Family.AddTelephoneObject(tvm.Phone)
                    End If
                    If m_IsLocalAgencyContactPersonTelephonesCollection = True Then
                        Dim tvm As FamilyTelephoneVM
                        tvm = CType(newItem, FamilyTelephoneVM)
                        Me.m_LocalAgencyContactPerson.AddTelephoneObject(tvm.Phone)
                    End If
                    If m_IsRegionalAreaContactPersonCollection = True Then
                        Dim tvm As FamilyTelephoneVM
                        tvm = CType(newItem, FamilyTelephoneVM)
                        ' Regional area contact persons are changed through their Telephones list
                        ' directly, rather than through an AddTelephoneObject method.
                        Me.m_RegionalAreaContactPerson.Telephones.Add(tvm.Phone)
                    End If
                    If m_IsClinicContactPersonTelephonesCollection = True Then
                        Dim tvm As FamilyTelephoneVM
                        tvm = CType(newItem, FamilyTelephoneVM)
                        Me.m_ClinicContactPerson.AddTelephoneObject(tvm.Phone)
                    End If
                Next
                Me.PageIsDirty = True
            Case NotifyCollectionChangedAction.Remove
                If m_IsFamilyTelephonesCollection = True Then
                    For Each oldItem In e.OldItems
                        Me.m_Family.RemoveTelephoneObject(CType(oldItem, FamilyTelephoneVM).Phone)
                    Next
                End If
                If m_IsLocalAgencyContactPersonTelephonesCollection = True Then
                    For Each oldItem In e.OldItems
                        Me.m_LocalAgencyContactPerson.RemoveTelephoneObject(CType(oldItem, FamilyTelephoneVM).Phone)
                    Next
                End If
                If m_IsRegionalAreaContactPersonCollection = True Then
                    For Each oldItem In e.OldItems
                        Me.m_RegionalAreaContactPerson.Telephones.Remove(CType(oldItem, FamilyTelephoneVM).Phone)
                    Next
                End If
                If m_IsClinicContactPersonTelephonesCollection = True Then
                    For Each oldItem In e.OldItems
                        Me.m_ClinicContactPerson.RemoveTelephoneObject(CType(oldItem, FamilyTelephoneVM).Phone)
                    Next
                End If
                Me.PageIsDirty = True
            Case NotifyCollectionChangedAction.Replace
                If m_IsFamilyTelephonesCollection = True Then
                    For Each newItem In e.NewItems
                        Me.m_Family.AddTelephoneObject(CType(newItem, FamilyTelephoneVM).Phone)
                    Next
                    For Each oldItem In e.OldItems
                        Me.m_Family.RemoveTelephoneObject(CType(oldItem, FamilyTelephoneVM).Phone)
                    Next
                End If
                If m_IsLocalAgencyContactPersonTelephonesCollection = True Then
                    For Each newItem In e.NewItems
                        Me.m_LocalAgencyContactPerson.AddTelephoneObject(CType(newItem, FamilyTelephoneVM).Phone)
                    Next
                    For Each oldItem In e.OldItems
                        Me.m_LocalAgencyContactPerson.RemoveTelephoneObject(CType(oldItem, FamilyTelephoneVM).Phone)
                    Next
                End If
                If m_IsClinicContactPersonTelephonesCollection = True Then
                    For Each newItem In e.NewItems
                        Me.m_ClinicContactPerson.AddTelephoneObject(CType(newItem, FamilyTelephoneVM).Phone)
                    Next
                    For Each oldItem In e.OldItems
                        Me.m_ClinicContactPerson.RemoveTelephoneObject(CType(oldItem, FamilyTelephoneVM).Phone)
                    Next
                End If
                Me.PageIsDirty = True
            ' Move and Reset make no model change, but they still reach the count event and the
            ' dirty flag below. Only an action value outside the five listed exits early.
            Case NotifyCollectionChangedAction.Move
            Case NotifyCollectionChangedAction.Reset
            Case Else
                Exit Sub
        End Select
        ' Raised after every Add, Remove, Replace, Move or Reset, so listeners can refresh the
        ' phone count.
        RaiseEvent UpdateTelephonesCount()
        PageIsDirty = True
    End Sub
    ''' <summary>
    ''' Counts the phones whose Number equals the caller's, including the caller itself, so a count
    ''' above one means another phone shares the number. Example: with numbers A, B, A, either A
    ''' entry gives a count of 2 and calls SetNumber(True), while B gives 1 and calls
    ''' SetNumber(False). Only the phone that raised the event is updated.
    ''' </summary>
    Private Sub DuplicateNumber(ByVal TelePhoneNumberVM As FamilyTelephoneVM)
        Dim DuplicateRecordList As New List(Of FamilyTelephoneVM)
        DuplicateRecordList = (From _item As FamilyTelephoneVM In m_PhoneNumbersVM
                     Where _item.Number = TelePhoneNumberVM.Number
                     Select (_item)).ToList()

        If DuplicateRecordList IsNot Nothing AndAlso DuplicateRecordList.Count > 1 Then
            TelePhoneNumberVM.SetNumber(True)
        Else
            TelePhoneNumberVM.SetNumber(False)
        End If

    End Sub
    ''' <summary>
    ''' SMS is enabled only in family mode and only for a phone type whose ID is 3. In every other
    ''' case SMS is switched off, the carrier is cleared, and SetCarrier is called on the phone.
    ''' </summary>
    Private Sub VisibleIsSMS(ByVal TelePhoneNumberVM As FamilyTelephoneVM)
        Dim smsVisibleList As New List(Of FamilyTelephoneVM)

        If Me.m_Family IsNot Nothing AndAlso TelePhoneNumberVM.Type.ID = 3 Then
            TelePhoneNumberVM.IsSMSEnabled = True
        Else
            TelePhoneNumberVM.IsSMSEnabled = False
            TelePhoneNumberVM.IsSMS = False
            TelePhoneNumberVM.CellPhoneCarrier = Nothing
            TelePhoneNumberVM.SetCarrier()
        End If
    End Sub

    ''' <summary>
    ''' Makes the chosen phone the owner's primary: the previous primary's IsPrimary is cleared and
    ''' the new one's is set. The page is marked dirty only when the primary actually changes.
    ''' Reselecting the current primary changes nothing but still raises OnPrimaryPhoneSelected, and
    ''' a parameter that is not a phone view model does nothing.
    ''' </summary>
    Private Sub OnPrimarySelected(e As Object)
        If TypeOf e Is FamilyTelephoneVM Then
            Dim t_Phone As Phone = Nothing
            t_Phone = CType(e, FamilyTelephoneVM).Phone

            If m_IsFamilyTelephonesCollection = True Then
                ' Compared by reference, so a different Phone object with the same ID counts as a
                ' change.
                If Not Object.ReferenceEquals(m_Family.PrimaryTelephone, t_Phone) Then
                    If Not Me.m_Family.PrimaryTelephone Is Nothing Then
                        Me.m_Family.PrimaryTelephone.IsPrimary = False
                    End If
                    Me.m_Family.PrimaryTelephone = t_Phone
                    t_Phone.IsPrimary = True
                    Me.PageIsDirty = True
                End If
            End If
            If m_IsLocalAgencyContactPersonTelephonesCollection = True Then
                If Not Object.ReferenceEquals(m_LocalAgencyContactPerson.PrimaryTelephone, t_Phone) Then
                    If Not Me.m_LocalAgencyContactPerson.PrimaryTelephone Is Nothing Then
                        Me.m_LocalAgencyContactPerson.PrimaryTelephone.IsPrimary = False
                    End If
                    Me.m_LocalAgencyContactPerson.PrimaryTelephone = t_Phone
                    t_Phone.IsPrimary = True
                    Me.PageIsDirty = True
                End If
            End If
            If m_IsRegionalAreaContactPersonCollection Then
                If Not Object.ReferenceEquals(m_RegionalAreaContactPerson.PrimaryTelephone, t_Phone) Then
                    If m_RegionalAreaContactPerson.PrimaryTelephone IsNot Nothing Then
                        m_RegionalAreaContactPerson.PrimaryTelephone.IsPrimary = False
                    End If
                    m_RegionalAreaContactPerson.PrimaryTelephone = t_Phone
                    t_Phone.IsPrimary = True
                    PageIsDirty = True
                End If
            End If
            If m_IsClinicContactPersonTelephonesCollection = True Then
                If Not Object.ReferenceEquals(m_ClinicContactPerson.PrimaryTelephone, t_Phone) Then
                    If Not Me.m_ClinicContactPerson.PrimaryTelephone Is Nothing Then
                        Me.m_ClinicContactPerson.PrimaryTelephone.IsPrimary = False
                    End If
                    Me.m_ClinicContactPerson.PrimaryTelephone = t_Phone
                    t_Phone.IsPrimary = True
                    Me.PageIsDirty = True
                End If
            End If
            RaiseEvent OnPrimaryPhoneSelected()
        End If
    End Sub

End Class
