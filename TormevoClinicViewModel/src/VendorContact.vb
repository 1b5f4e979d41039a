''' <summary>
''' Holds the fields of one vendor contact while it is edited, for a popup that is given the parent
''' Vendor. Every property setter except the two flags and ShowPopup marks the page dirty, so
''' cancelling can ask whether to save first. The save and cancel commands both end in OnSave or
''' OnCancelConfirmation. Those methods hide the popup and raise SaveButtonPressed or
''' CancelButtonPressed for the owner to act on. Saving first clears all errors, then runs Validate,
''' which requires a first name, last name and phone number.
''' </summary>
Public Class VendorContact
    Inherits ViewModelBase
    Private m_Vendor As Vendor
    Private m_FirstName As String
    Private m_LastName As String
    Private m_Title As String
    Private m_PhoneNumber As String = String.Empty
    Private m_EmailAddress As String
    Private m_IsPrimaryContact As Boolean
    Private m_ShowPopup As Boolean
    Private m_IsPrimaryContactEnabled As Boolean = True

    Public ReadOnly Property Name As String
        Get
            ' A Nothing part joins as an empty string, so FirstName "Ann" with no LastName gives
            ' "Ann ".
            Return FirstName & " " & LastName
        End Get
    End Property

    Public Property FirstName As String
        Get
            Return m_FirstName
        End Get

        Set(value As String)
            m_FirstName = value
            PageIsDirty = True
            RaisePropertyChanged("FirstName")

        End Set
    End Property

    Public Property LastName As String
        Get
            Return m_LastName
        End Get

        Set(value As String)
            m_LastName = value
            PageIsDirty = True
            RaisePropertyChanged("LastName")

        End Set
    End Property

    Public Property Title As String
        Get
            Return m_Title
        End Get

        Set(value As String)
            m_Title = value
            PageIsDirty = True
            RaisePropertyChanged("Title")

        End Set
    End Property
    Public Property PhoneNumber As String
        Get
            Return m_PhoneNumber
        End Get

        Set(value As String)
            ' Clears any earlier error for this field so a new value is not still flagged.
            ' Validate adds it again on the next save if the value is still empty.
            ClearValidationErrors("PhoneNumber")
            m_PhoneNumber = value
            PageIsDirty = True
            RaisePropertyChanged("PhoneNumber")

        End Set
    End Property
    Public Property EmailAddress As String
        Get
            Return m_EmailAddress
        End Get

        Set(value As String)
            ClearValidationErrors("EmailAddress")
            m_EmailAddress = value
            PageIsDirty = True
            RaisePropertyChanged("EmailAddress")

        End Set
    End Property

    Public Property IsPrimaryContact As Boolean
        Get
            Return m_IsPrimaryContact
        End Get

        Set(value As Boolean)
            m_IsPrimaryContact = value
            ' Marks the page dirty but raises no property notification.
            PageIsDirty = True
        End Set

    End Property

    Public Property IsPrimaryContactEnabled As Boolean
        Get
            Return m_IsPrimaryContactEnabled
        End Get

        Set(value As Boolean)
            m_IsPrimaryContactEnabled = value
        End Set

    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Sub New(ByRef _Vendor As Vendor)
        m_Vendor = _Vendor

        ' Only one contact may be primary. If any existing contact of the vendor already is, the
        ' checkbox starts disabled, and the loop stops at the first match.
        For Each _VendorContactPerson As VendorContactPerson In m_Vendor.VendorContacts
            If _VendorContactPerson.IsPrimaryContact Then
                m_IsPrimaryContactEnabled = False
                Exit For
            End If
        Next

        HelpLink = Help.Vendor_Contact
    End Sub

    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            ' Each read builds a new RelayCommand bound to OnSave.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' The save prompt appears only for unsaved edits on an editable page. Otherwise the code
        ' acts as if No was answered and closes without saving.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If

    End Sub
    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' Cancel matches neither branch, so the popup stays open with its edits.
        If e.Result = MessageBoxResult.No Then
            ShowPopup = False
            RaiseEvent CancelButtonPressed()
        ElseIf e.Result = MessageBoxResult.Yes Then
            ' Saving from the prompt can fail validation, and then the popup stays open.
            OnSave(Nothing)
        End If
    End Sub

    Private Sub OnSave(ByVal NavigateTo As Object)
        ' Clears every error first so ones left from an earlier attempt do not fail this one.
        ClearAllValidationErrors()
        If Me.Validate Then
            PageIsDirty = False
            ShowPopup = False
            RaiseEvent SaveButtonPressed()
        Else
            ' Keeps the page dirty after a failed save so a later cancel still asks to save.
            PageIsDirty = True
        End If
    End Sub

    Private Function Validate() As Boolean
        ' Len of Nothing is 0, so the length test alone covers null. Whitespace such as "  " has
        ' length 2 and passes.
        If IsNothing(FirstName) = True Or Len(FirstName) = 0 Then
            AddValidationError("FirstName", StringTable.Vendor.ValidationErrorMessages.FirstName, MessageType.Erratum)
            RaisePropertyChanged("FirstName")
        End If
        If IsNothing(LastName) = True Or Len(LastName) = 0 Then
            AddValidationError("LastName", StringTable.Vendor.ValidationErrorMessages.LastName, MessageType.Erratum)
            RaisePropertyChanged("LastName")
        End If
        If IsNothing(PhoneNumber) = True Or Len(PhoneNumber) = 0 Then
            AddValidationError("PhoneNumber", StringTable.Vendor.ValidationErrorMessages.PhoneNumber, MessageType.Erratum)
            RaisePropertyChanged("PhoneNumber")
        End If

        ' Title and EmailAddress are never checked here, so only these three required fields can
        ' add errors.
        If ValidationErrors.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
