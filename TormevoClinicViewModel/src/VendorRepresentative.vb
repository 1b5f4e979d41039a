' View model for adding or editing a vendor representative: it wraps a Model.VendorRepresentative,
' exposes its fields for binding with validation and dirty tracking, and saves it inside a
' transaction. The name, title and email setters write straight into the model, while the phone is
' held in m_phone and copied into the model's Phone object only by OnSave. The Temp properties
' hold a snapshot that a cancel copies back into the live properties; nothing in this class fills
' them except TempAddress, so callers supply them. The address control's print button is wired to
' OnPrintMailingAddress, which validates the names and the address before opening a PrintLabels
' popup. Save and cancel finish by raising SaveButtonPressed or CancelButtonPressed for the host
' to react to.
Imports Tormevo.Framework
Imports Tormevo.Model.Hardware
Imports Tormevo.Model
Imports Tormevo.ProxyService
Imports Tormevo.Framework.Logging
Imports System.Transactions
Imports System.Windows

Public Class VendorRepresentative
    : Inherits ViewModelBase


    ''' <summary>
    ''' Backing model for ID, Title, the names and the email; the phone and address are kept
    ''' separately and written into it by OnSave.
    ''' </summary>
    Private m_VendorRepresentative As Model.VendorRepresentative
    Private m_PrintLabelsPopup As PrintLabels
    ''' <summary>
    ''' The Temp fields are the snapshot restored by SaveTempData when edits are cancelled.
    ''' </summary>
    Private m_TempTitle As String
    Private m_TempLastName As String
    Private m_TempFirstName As String
    Private m_TempPhone As String
    Private m_TempEmailAddress As String
    Private m_TempAddress As AddressControlVM

    Private IsNew As Boolean

    ''' <summary>
    ''' Carries the email address of the model as it stood when it was saved.
    ''' </summary>
    Public Event SaveButtonPressed(ByVal Email As String)
    Public Event CancelButtonPressed()

    Public Property PrintLabels() As PrintLabels
        Get
            Return m_PrintLabelsPopup
        End Get
        Set(ByVal value As PrintLabels)
            m_PrintLabelsPopup = value
            RaisePropertyChanged("PrintLabels")
        End Set
    End Property

    ''' <summary>
    ''' The Temp setters raise no change notification; they only store values for SaveTempData to
    ''' copy back.
    ''' </summary>
    Public Property TempFirstName As String
        Get
            Return m_TempFirstName
        End Get
        Set(value As String)
            m_TempFirstName = value
        End Set
    End Property

    Public Property TempLastName As String
        Get
            Return m_TempLastName
        End Get
        Set(value As String)
            m_TempLastName = value
        End Set
    End Property

    Public Property TempAddress As AddressControlVM
        Get
            Return m_TempAddress
        End Get
        Set(ByVal value As AddressControlVM)
            m_TempAddress = value
            RaisePropertyChanged("TempAddress")
        End Set
    End Property

    Public Property TempPhone As String
        Get
            Return m_TempPhone
        End Get
        Set(value As String)
            m_TempPhone = value
        End Set
    End Property

    Public Property TempTitle As String
        Get
            Return m_TempTitle
        End Get
        Set(value As String)
            m_TempTitle = value
        End Set
    End Property

    Public Property TempEmailAddress As String
        Get
            Return m_TempEmailAddress
        End Get
        Set(value As String)
            m_TempEmailAddress = value
        End Set
    End Property

    Public Property VendorRepresentativeModel As Tormevo.Model.VendorRepresentative
        Get
            Return m_VendorRepresentative
        End Get
        Set(ByVal value As Tormevo.Model.VendorRepresentative)
            m_VendorRepresentative = value
        End Set
    End Property

    ''' <summary>
    ''' These properties read and write the model directly, so m_VendorRepresentative must be set;
    ''' only the parameterless constructor is sure to create one.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return m_VendorRepresentative.ID
        End Get
        Set(ByVal value As Integer)
            m_VendorRepresentative.ID = value
        End Set
    End Property

    Public Property Title As String
        Get
            Return m_VendorRepresentative.Title
        End Get
        Set(value As String)
            ' Clears this property's old errors and marks the page dirty, but unlike the name,
            ' phone and email setters it publishes no update event.
            ClearValidationErrors("Title")
            m_VendorRepresentative.Title = value
            PageIsDirty = True
            RaisePropertyChanged("Title")
        End Set
    End Property

    Public ReadOnly Property FullName As String
        Get
            ' Last name first, for example "Smith Ann"; no notification is raised for FullName
            ' itself when either name changes.
            Return LastName & " " & FirstName
        End Get
    End Property

    Public Property LastName As String
        Get
            Return m_VendorRepresentative.LastName
        End Get
        Set(ByVal value As String)
            ' Each edit clears old errors for the field, marks the page dirty and publishes
            ' VendorRepresentativeUpdatedProperty so subscribers can refresh.
            ClearValidationErrors("LastName")
            m_VendorRepresentative.LastName = value
            PageIsDirty = True
            EventAggregatorservice.EventService.GetEvent(Of VendorRepresentativeUpdatedProperty).Publish(Nothing)
            RaisePropertyChanged("LastName")
        End Set
    End Property

    Public Property FirstName As String
        Get
            Return m_VendorRepresentative.FirstName
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("FirstName")
            m_VendorRepresentative.FirstName = value
            PageIsDirty = True
            EventAggregatorservice.EventService.GetEvent(Of VendorRepresentativeUpdatedProperty).Publish(Nothing)
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    ''' <summary>
    ''' Raw phone number, kept apart from the model until OnSave copies it into
    ''' m_VendorRepresentative.Phone.
    ''' </summary>
    Dim m_phone As String
    Public Property Phone As String
        Get
            Return m_phone
        End Get
        Set(value As String)
            ClearValidationErrors("Phone")
            m_phone = value

            PageIsDirty = True
            EventAggregatorservice.EventService.GetEvent(Of VendorRepresentativeUpdatedProperty).Publish(Nothing)
            ' Notifying both names keeps the formatted ViewPhone in step with the raw value.
            RaisePropertyChanged("Phone", "ViewPhone")
        End Set
    End Property

    Public ReadOnly Property ViewPhone As String
        Get

            ' Only a value of exactly ten characters is formatted, so "5551234567" becomes "(555)
            ' 123-4567"; any other length, including Nothing where Len gives 0, is returned as is.
            If Len(m_phone) = 10 Then
                Return (String.Format("({0}) {1}-{2}", m_phone.Substring(0, 3), m_phone.Substring(3, 3), m_phone.Substring(6, 4)))
            Else
                Return m_phone
            End If
        End Get
    End Property

    Public Property EmailAddress As String
        Get
            Return m_VendorRepresentative.EmailAddress
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("EmailAddress")
            m_VendorRepresentative.EmailAddress = value
            EventAggregatorservice.EventService.GetEvent(Of VendorRepresentativeUpdatedProperty).Publish(Nothing)
            RaisePropertyChanged("EmailAddress")
            PageIsDirty = True
        End Set
    End Property

    Public Property AddressID As Integer?


    Private m_Address As AddressControlVM
    Public Property Address() As AddressControlVM
        Get
            Return m_Address
        End Get
        Set(value As AddressControlVM)
            m_Address = value
            RaisePropertyChanged("Address")
        End Set
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Starts with an empty model plus two blank optional address view models, one live and one
    ''' kept as the cancel snapshot.
    ''' </summary>
    Sub New()
        MyBase.New()
        m_VendorRepresentative = New Model.VendorRepresentative
        m_Address = New AddressControlVM(New Tormevo.Model.Address, AddressType.None, False)
        ' Removing before adding keeps OnPrintMailingAddress attached once even if this wiring
        ' runs again on the same address instance; the same pair is used wherever Address is
        ' replaced.
        RemoveHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        AddHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        m_Address.IsRequired = False  'make the address optional
        m_TempAddress = New AddressControlVM(New Tormevo.Model.Address, AddressType.None, False)
        ListenforErrorChanges = True
        HelpLink = Help.Vendor_Appeal_Representative
    End Sub

    ''' <summary>
    ''' Builds from another view model by taking its model and phone; the model's Phone must not be
    ''' Nothing. Setting Phone through the property marks the page dirty and publishes the update
    ''' event during construction. If the model has no address, m_Address stays Nothing until
    ''' GetAddress creates one.
    ''' </summary>
    Sub New(ByVal VendorRepresentative As VendorRepresentative)
        MyBase.New()
        If VendorRepresentative IsNot Nothing Then
            m_VendorRepresentative = VendorRepresentative.VendorRepresentativeModel
            Me.Phone = VendorRepresentative.VendorRepresentativeModel.Phone.Number
            If VendorRepresentative.VendorRepresentativeModel.Address IsNot Nothing Then
                Me.Address = New AddressControlVM(VendorRepresentative.VendorRepresentativeModel.Address, AddressType.None, False)
                RemoveHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
                AddHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
                Address.IsRequired = False  'make the address optional
            End If
            ListenforErrorChanges = True
        End If
        HelpLink = Help.Vendor_Appeal_Representative
    End Sub

    ''' <summary>
    ''' Same as the previous constructor but from a model directly; passing Nothing leaves
    ''' m_VendorRepresentative unset, and m_TempAddress is not created on either of these paths.
    ''' </summary>
    Sub New(ByVal VendorRepresentative As Tormevo.Model.VendorRepresentative)
        MyBase.New()
        If VendorRepresentative IsNot Nothing Then
            m_VendorRepresentative = VendorRepresentative
            Me.Phone = VendorRepresentative.Phone.Number
            If VendorRepresentative.Address IsNot Nothing Then
                Me.Address = New AddressControlVM(VendorRepresentative.Address, AddressType.None, False)
                RemoveHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
                AddHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
                Address.IsRequired = False  'make the address optional
            End If
            ListenforErrorChanges = True
        End If
        HelpLink = Help.Vendor_Appeal_Representative
    End Sub

    ''' <summary>
    ''' Each read returns a fresh RelayCommand bound to OnSave.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' A prompt appears only when there are unsaved edits on an editable page; otherwise the cancel
    ''' goes straight through as if No had been chosen.
    ''' </summary>
    Private Sub OnCancel(ByVal value As Object)
        If PageIsDirty Then
            If Not PageIsReadOnly Then
                ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf CancelConfirmation, False)
            Else
                CancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
            End If
        Else
            CancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub


    ''' <summary>
    ''' No discards the edits, Yes saves them, and any other answer such as Cancel leaves the form
    ''' as it is.
    ''' </summary>
    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            ShowPopup = False
            SaveTempData()
            ' SaveTempData goes through the setters, which set PageIsDirty back to True, so it is
            ' cleared again here before the host is told.
            PageIsDirty = False

            RaiseEvent CancelButtonPressed()

        ElseIf e.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Copies the Temp snapshot back into the live properties through their setters, so each one
    ''' clears its errors and publishes update events. Address becomes the TempAddress instance
    ''' itself, which is why the print handler is rewired on it.
    ''' </summary>
    Private Sub SaveTempData()

        LastName = TempLastName
        FirstName = TempFirstName
        Title = TempTitle
        Phone = TempPhone
        Address = TempAddress
        If Address IsNot Nothing Then
            RemoveHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
            AddHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        End If
        EmailAddress = m_TempEmailAddress

    End Sub

    ''' <summary>
    ''' Clears every error and re-runs validation; when anything fails nothing is saved and the page
    ''' stays dirty.
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)
        ClearAllValidationErrors()  'let's clear all errors and put them back if they are still there.
        CheckPreSaveValidation()
        If Me.IsValid Then
            PageIsDirty = False


            Dim isTransactionSuccessful = False
            Try


                'Phone Number
                If m_phone IsNot Nothing AndAlso m_phone.Trim.Length > 0 Then
                    If m_VendorRepresentative.Phone Is Nothing Then m_VendorRepresentative.Phone = New Model.Phone()
                    m_VendorRepresentative.Phone.Number = m_phone
                    m_VendorRepresentative.Phone.PhoneTypeID = 1
                    m_VendorRepresentative.Phone.IsDoNotCall = False
                    m_VendorRepresentative.Phone.IsAutoDial = False

                Else
                    If m_VendorRepresentative.Phone IsNot Nothing Then m_VendorRepresentative.Phone = Nothing
                End If

                ' The names and email already reached the model through their setters; these lines
                ' write them back before the save.
                m_VendorRepresentative.Title = Title
                m_VendorRepresentative.LastName = LastName
                m_VendorRepresentative.FirstName = FirstName
                m_VendorRepresentative.EmailAddress = EmailAddress


                ' The address is saved only when it has a ZIP code, so an address with a street
                ' but an empty ZIP is dropped and the representative is saved without one.
                ' m_Address must not be Nothing here.
                If m_Address.Address IsNot Nothing AndAlso Not String.IsNullOrEmpty(m_Address.Address.ZipCode) Then
                    m_VendorRepresentative.Address = m_Address.Address
                    Address = m_Address
                Else
                    m_VendorRepresentative.Address = Nothing
                End If

                ' Complete is reached only if Save returns, so an exception disposes the scope
                ' without committing; the rethrow then skips closing the popup and raising
                ' SaveButtonPressed, although PageIsDirty has already been cleared.
                Using ts As New TransactionScope
                    Model.VendorRepresentative.Save(m_VendorRepresentative)
                    ts.Complete()
                End Using
            Catch ex As Exception
                Throw
            End Try
            ShowPopup = False
            RaiseEvent SaveButtonPressed(m_VendorRepresentative.EmailAddress)

        Else
            PageIsDirty = True
        End If
    End Sub

    'handles the click/press of the print mailing address button on the address control
    Protected Sub OnPrintMailingAddress(ByVal Parameter As Model.Address)
        ' All three checks run even after one fails, so the summary can list every problem at
        ' once.
        Dim ValidationPassed As Boolean = True
        'check to see if this rep has been initialized on both first and last names
        Validate("LastName")
        If HasError("LastName") Then
            ValidationPassed = False
        End If

        Validate("FirstName")
        If HasError("FirstName") Then
            ValidationPassed = False
        End If


        Address.ClearAllValidationErrors()
        ' The address is checked in its print-only mode, which is separate from the save-time
        ' check.
        Address.ValidateNotRequiredForPrintOnly()
        If Not Address.IsValid Then
            ValidationPassed = False
        End If


        If ValidationPassed Then
            Dim ListOfPrintLabels As New List(Of MailingLabel)

            ' A label is added only when the first street line is non-empty, so otherwise the
            ' popup opens with an empty list; StreetAddress1 must not be Nothing.
            If Address.Address.StreetAddress1.Length > 0 Then
                With ListOfPrintLabels
                    .Add(New MailingLabel With {.MailingAddress = Address.Address, .Name = String.Empty, .ContactLastName = LastName, .ContactFirstName = FirstName, .ContactTitle = If(Title IsNot Nothing, Title, String.Empty)})
                End With
            End If


            ' A new popup is created for each click, and the completion handler is attached to
            ' that new instance.
            PrintLabels = New PrintLabels(ListOfPrintLabels)
            PrintLabels.ShowPopup = True
            AddHandler PrintLabels.PrintButtonPressed, AddressOf OnPrintLabelsPopupClosed
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnPrintLabelsPopupClosed()
        PostStatusMessage("Mailing Label Print/Export Complete")
    End Sub

    ''' <summary>
    ''' Clears the given property's errors, runs its own check, then runs a case-insensitive
    ''' duplicate-name check against every representative from the vendor data service. The
    ''' duplicate check runs whichever property is being validated, and any NameExists error is
    ''' filed under that property.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)
        Dim ApplicationErrors As List(Of Model.VendorRepresentative)
        Select Case propertyName
            Case "LastName"
                If LastName Is Nothing OrElse String.IsNullOrEmpty(LastName) Then
                    AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.LastName, MessageType.Erratum)
                    RaisePropertyChanged("LastName")
                End If
            Case "FirstName"
                If FirstName Is Nothing OrElse String.IsNullOrEmpty(FirstName) Then
                    AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.FirstName, MessageType.Erratum)
                    RaisePropertyChanged("FirstName")
                End If
            Case "Phone"
                If Phone Is Nothing OrElse String.IsNullOrEmpty(Phone) Then 'if empty
                    AddValidationError("Phone", StringTable.ValidationErrorMessages.PhoneNumber.Required, MessageType.Erratum)
                    RaisePropertyChanged("Phone")
                Else
                    ' Non-empty phones must also pass the US phone format check.
                    If Not Formatting.US.ValidatePhoneNumber(Phone) Then
                        AddValidationError("Phone", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, MessageType.Erratum)
                        RaisePropertyChanged("Phone")
                    End If
                End If
            Case "EmailAddress"
                If String.IsNullOrEmpty(EmailAddress) Then
                    AddValidationError("EmailAddress", StringTable.VendorAppeal.ValidationErrorMessages.RequiredEmailAddress, MessageType.Erratum)
                    RaisePropertyChanged("EmailAddress")
                Else
                    ' Trimming goes through the EmailAddress setter, so it writes the trimmed
                    ' value into the model, marks the page dirty and publishes the update event
                    ' before the format check.
                    EmailAddress = EmailAddress.Trim()
                    If Not Formatting.US.ValidateEmail(EmailAddress) Then
                        AddValidationError("EmailAddress", StringTable.ValidationErrorMessages.Email.InvalidFormat, MessageType.Erratum)
                        RaisePropertyChanged("EmailAddress")
                    End If
                End If
            ' Address errors are held by the address view model and come back through the
            ' ValidationErrors override below.
            Case "Address"
                If Address IsNot Nothing Then
                    Address.ClearAllValidationErrors()
                    Address.CheckPreSaveValidation()
                End If

        End Select

        'lastly check to see if there have been any other representatives added with the same first and last name
        ApplicationErrors = Model.DataServicesFactory.GetVendorDataservice.GetAllRepresentatives
        ' Names are compared with ToLower, so an entry "Smith"/"Ann" matches an input of
        ' "smith"/"ann"; entries are skipped unless both current names are set.
        If ApplicationErrors.Count > 0 Then
            For Each item In ApplicationErrors
                If LastName IsNot Nothing AndAlso FirstName IsNot Nothing Then
                    If item.LastName.ToLower.Equals(LastName.ToLower) AndAlso item.FirstName.ToLower.Equals(FirstName.ToLower) Then
                        AddValidationError(propertyName, StringTable.VendorAppeal.ValidationErrorMessages.NameExists, MessageType.Erratum)
                    End If
                End If
            Next
        End If
        RaisePropertyChanged(propertyName)
    End Sub

    ''' <summary>
    ''' Only properties not yet validated are checked here; the summary is shown whenever any error
    ''' exists, including errors from the address.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("LastName") Then Validate("LastName")
        If Not HasBeenValidated("FirstName") Then Validate("FirstName")
        If Not HasBeenValidated("Phone") Then Validate("Phone")
        If Not HasBeenValidated("EmailAddress") Then Validate("EmailAddress")
        If Not HasBeenValidated("Address") Then Validate("Address")

        If ValidationErrors.Count > 0 Then
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Lazily creates a blank address view model when a constructor left none; the field is set
    ''' directly, so the change is raised by hand.
    ''' </summary>
    Public Sub GetAddress()
        If m_Address Is Nothing Then
            m_Address = New AddressControlVM(New Tormevo.Model.Address, AddressType.None, False)
            RemoveHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
            AddHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
            RaisePropertyChanged("Address")
        End If
    End Sub

    ''' <summary>
    ''' Merges this view model's errors with those of the address view model, so the error count in
    ''' CheckPreSaveValidation includes address problems.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim combined = MyBase.ValidationErrors
            If Address IsNot Nothing Then
                combined = combined.Concat(Address.ValidationErrors)
            End If
            Return combined
        End Get
    End Property

End Class
