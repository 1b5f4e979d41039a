' Backs a popup for editing a formula supplier's name, phone, fax, email and address. A
' constructor copies a model into private fields through Initialize, and each field setter clears
' and revalidates that field. Save runs pre-save validation, writes the fields back into the model
' and persists it with InsertOrUpdateFormulaSupplier. It then either refreshes the owning Vendor
' or, in standalone popup mode, raises FormulaSupplierListChanged. The address lives in a nested
' AddressControlVM: its errors are merged into ValidationErrors, and its print-label button opens
' a PrintLabels popup.
Option Explicit On
Option Strict On
Imports Ninject
Imports Tormevo.Model
Imports Tormevo.Framework
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Framework.Formatting

Public Class FormulaSupplier
    Inherits ViewModelBase

#Region "Class Variables"
    Private m_Phone As String
    Private m_Name As String
    Private m_EmailAddress As String
    Private m_Fax As String
    Private m_Address As AddressControlVM
    Private m_ShowPopup As Boolean
    Private m_IsAddressRequired As Boolean
    ''' <summary>
    ''' Only the VendorID constructor sets this to True, and in that mode m_Vendor stays Nothing, so
    ''' every use of m_Vendor sits behind a check of this flag.
    ''' </summary>
    Dim m_useAsPopup As Boolean = False
    Dim m_Vendor As Vendor
    Dim m_FormulaSupplierModel As Tormevo.Model.FormulaSupplier
    Dim m_PrintLabelsPopup As PrintLabels
#End Region


#Region "Enums"
#End Region


#Region "Properties"

    Public Property ID As Integer
    ''' <summary>
    ''' Raised after a successful save, only in popup mode, with the model returned from
    ''' InsertOrUpdateFormulaSupplier.
    ''' </summary>
    Public Event FormulaSupplierListChanged(model As Tormevo.Model.FormulaSupplier)

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("Name")
            m_Name = value
            Validate("Name")
            ' Of the field setters, only Name marks the page dirty, so editing only Phone, Fax or
            ' EmailAddress lets OnCancel close without asking.
            PageIsDirty = True
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return m_Phone
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("Phone")
            m_Phone = value
            Validate("Phone")
            RaisePropertyChanged("Phone")
        End Set
    End Property

    Public Property EmailAddress() As String
        Get
            Return m_EmailAddress
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("EmailAddress")
            m_EmailAddress = value
            Validate("EmailAddress")
            RaisePropertyChanged("EmailAddress")
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return m_Fax
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("Fax")
            m_Fax = value
            Validate("Fax")
            RaisePropertyChanged("Fax")
        End Set
    End Property

    Public Property Address As AddressControlVM
        Get
            Return m_Address
        End Get
        Set(ByVal value As AddressControlVM)
            m_Address = value
            RaisePropertyChanged("Address")
        End Set
    End Property

    ''' <summary>
    ''' Holds the real address while IsAddressRequired is False, so switching it back to True
    ''' restores what was entered.
    ''' </summary>
    Private _TempAddress As AddressControlVM

    Public Property FormulaSupplierModel As Tormevo.Model.FormulaSupplier
        Get
            Return m_FormulaSupplierModel
        End Get
        Set(ByVal value As Tormevo.Model.FormulaSupplier)
            m_FormulaSupplierModel = value
            RaisePropertyChanged("FormulaSupplierModel")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Switching from True to False stashes the current address view model, swaps in a blank one
    ''' and clears address errors. Switching back restores the stash, or keeps the current view
    ''' model if nothing was stashed.
    ''' </summary>
    Public Property IsAddressRequired As Boolean
        Get
            Return m_IsAddressRequired
        End Get
        Set(value As Boolean)
            m_IsAddressRequired = value
            If (m_IsAddressRequired) Then
                If (Not _TempAddress Is Nothing) Then
                    m_Address = _TempAddress
                End If
            Else
                If (Not m_Address Is Nothing) Then
                    _TempAddress = m_Address
                    m_Address = New AddressControlVM(New Tormevo.Model.Address, AddressType.Unknown, False)
                End If
                ClearValidationErrosOfAddress()
            End If
            ' Address checks run only while an address is required.
            m_Address.IsValidationActive = m_IsAddressRequired
            ' Removing before adding keeps exactly one subscription, and the blank view model
            ' created above needs its own handler because it is a new object.
            RemoveHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
            AddHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
            RaisePropertyChanged("IsAddressRequired", "Address")
        End Set
    End Property


#End Region


#Region "Popup Properties"

    Public Property PrintLabels As PrintLabels
        Get
            Return m_PrintLabelsPopup
        End Get
        Set(ByVal value As PrintLabels)
            m_PrintLabelsPopup = value
            RaisePropertyChanged("PrintLabels")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Editing mode tied to the owning Vendor, which save uses to refresh its supplier list and
    ''' Name validation uses to decide whether to check for duplicates.
    ''' </summary>
    Public Sub New(ByRef Vendor As Vendor, FormulaSupplier As Tormevo.Model.FormulaSupplier)
        m_Vendor = Vendor
        m_FormulaSupplierModel = FormulaSupplier
        Initialize()
    End Sub


    ''' <summary>
    ''' Popup mode: VendorID is not stored and no Vendor is kept.
    ''' </summary>
    Public Sub New(VendorID As Integer, FormulaSupplier As Tormevo.Model.FormulaSupplier)
        m_useAsPopup = True
        m_FormulaSupplierModel = FormulaSupplier
        Initialize()
    End Sub


    ''' <summary>
    ''' Writes the backing fields directly instead of going through the setters, so loading runs no
    ''' validation and does not mark the page dirty.
    ''' </summary>
    Private Sub Initialize()
        HelpLink = Help.Formula_Supplier
        If Not m_FormulaSupplierModel Is Nothing Then
            ID = m_FormulaSupplierModel.ID
            m_Name = m_FormulaSupplierModel.Name
            m_EmailAddress = m_FormulaSupplierModel.OfficeEmailAddress
            m_IsAddressRequired = m_FormulaSupplierModel.IsAddressRequired

            ' Phone and fax are separate objects on the model and may be Nothing; a missing one
            ' loads as a Nothing string.
            If Not m_FormulaSupplierModel.Fax Is Nothing Then
                m_Fax = m_FormulaSupplierModel.Fax.Number
            Else
                m_Fax = Nothing
            End If
            If Not m_FormulaSupplierModel.Phone Is Nothing Then
                m_Phone = m_FormulaSupplierModel.Phone.Number
            Else
                m_Phone = Nothing
            End If

            ' Address validation starts active only when the model already has an address;
            ' otherwise a blank address is edited with validation off.
            If Not FormulaSupplierModel.Address Is Nothing Then
                m_Address = New AddressControlVM(m_FormulaSupplierModel.Address, AddressType.Unknown, False)
                m_Address.IsValidationActive = True
            Else
                m_Address = New AddressControlVM(New Tormevo.Model.Address, AddressType.Unknown, False)
                m_Address.IsValidationActive = False
            End If
        Else
            m_Address = New AddressControlVM(New Tormevo.Model.Address, AddressType.Unknown, False)
            m_Address.IsValidationActive = False
        End If
        RemoveHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        AddHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        ListenforErrorChanges = True
    End Sub


    Private Sub OnCancel(NavigateTo As Object)
        ' Asks only when there are unsaved edits on an editable page; otherwise it behaves as if
        ' No were pressed and just closes.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' No closes without saving, Yes saves (closing only if validation passes), and Cancel
        ' leaves the popup open.
        If e.Result = MessageBoxResult.No Then
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)
        End If
    End Sub

    Private Sub OnSave(NavigateTo As Object)
        ' Errors are cleared and re-checked so the IsValid test below reflects the current values.
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If IsValid Then
            PageIsDirty = False
            Dim TempIsNew As Boolean = False

            ' A supplier that was never loaded is created here and inserted by the save call
            ' below.
            If m_FormulaSupplierModel Is Nothing Then
                m_FormulaSupplierModel = New Tormevo.Model.FormulaSupplier()
                TempIsNew = True
            End If

            ' A phone of only spaces counts as empty and removes the model's phone. Phone and fax
            ' share the Phone type and differ by PhoneTypeID, 1 here and 2 for fax.
            If Not m_Phone Is Nothing AndAlso m_Phone.Trim.Length > 0 Then
                If m_FormulaSupplierModel.Phone Is Nothing Then
                    m_FormulaSupplierModel.Phone = New Tormevo.Model.Phone()
                End If
                m_FormulaSupplierModel.Phone.Number = m_Phone
                m_FormulaSupplierModel.Phone.PhoneTypeID = 1
                m_FormulaSupplierModel.Phone.IsDoNotCall = False
                m_FormulaSupplierModel.Phone.IsAutoDial = False
            Else
                If Not m_FormulaSupplierModel.Phone Is Nothing Then
                    m_FormulaSupplierModel.Phone = Nothing
                End If
            End If

            If Not m_Fax Is Nothing AndAlso m_Fax.Trim.Length > 0 Then
                If m_FormulaSupplierModel.Fax Is Nothing Then
                    m_FormulaSupplierModel.Fax = New Tormevo.Model.Phone()
                End If
                m_FormulaSupplierModel.Fax.Number = m_Fax
                m_FormulaSupplierModel.Fax.PhoneTypeID = 2
                m_FormulaSupplierModel.Fax.IsDoNotCall = False
                m_FormulaSupplierModel.Fax.IsAutoDial = False
            Else
                If Not m_FormulaSupplierModel.Fax Is Nothing Then
                    m_FormulaSupplierModel.Fax = Nothing
                End If
            End If

            m_FormulaSupplierModel.Name = m_Name
            m_FormulaSupplierModel.OfficeEmailAddress = m_EmailAddress

            ' The address is saved only while it is required; otherwise the model's address is
            ' cleared even if fields were typed in.
            If Not m_Address.Address Is Nothing And m_IsAddressRequired Then
                m_FormulaSupplierModel.Address = m_Address.Address
            Else
                m_FormulaSupplierModel.Address = Nothing
            End If

            Try
                ' The returned model replaces the local one, so the Vendor update and the event
                ' below both get the saved instance. A rethrown exception leaves the popup open.
                m_FormulaSupplierModel = Tormevo.Model.FormulaSupplier.InsertOrUpdateFormulaSupplier(m_FormulaSupplierModel)
            Catch ex As Exception
                Throw
            End Try
            If Not m_useAsPopup Then
                ' A new vendor reloads its whole supplier list, while an existing vendor pushes
                ' the saved model into its selected supplier row.
                If m_Vendor.IsNew Then
                    m_Vendor.GetAllFormulaSupplier()
                Else
                    If Not m_Vendor.SelectedFormulaSupplier Is Nothing Then
                        m_Vendor.SelectedFormulaSupplier.FormulaSupplierModel = m_FormulaSupplierModel
                    End If
                End If
            Else
                RaiseEvent FormulaSupplierListChanged(m_FormulaSupplierModel)
            End If
            ShowPopup = False
        Else
            ' Keeps the popup open, shows the error summary and raises a change for all properties
            ' so bindings refresh.
            PageIsDirty = True
            IsValidationErrorSummaryVisible = True
            RaisePropertyChanged()
        End If
    End Sub

    ''' <summary>
    ''' Re-runs the rule for one field and raises its change notification so the bound error display
    ''' updates.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)

        ClearValidationErrors(propertyName)

        Select Case propertyName
            Case "Name"
                If m_Name Is Nothing OrElse String.IsNullOrEmpty(m_Name) Then
                    AddValidationError(propertyName, StringTable.FormulaSupplier.ValidationErrorMessages.Name, MessageType.Erratum)
                Else
                    If Not m_Name Is Nothing Then
                        If Not m_useAsPopup Then
                            ' Duplicate names are checked only for a new vendor. The check is
                            ' case-insensitive and skips this supplier's own ID, so "Acme" clashes
                            ' with an existing "ACME" of a different ID.
                            If m_Vendor.IsNew Then
                                Dim list As IList(Of Tormevo.Model.FormulaSupplier) = Tormevo.Model.DataServicesFactory.GetVendorDataservice().GetAllFormulaSuppliers
                                For Each item In list
                                    If item.ID <> ID AndAlso item.Name.ToLower.Equals(m_Name.ToLower) Then
                                        AddValidationError(propertyName, StringTable.FormulaSupplier.ValidationErrorMessages.NameExists, MessageType.Erratum)
                                    End If
                                Next

                            End If
                        End If
                    End If

                End If
            Case "Phone"
                ' Empty phone and fax are allowed, and only non-empty values must pass the phone
                ' format check.
                If Not String.IsNullOrEmpty(m_Phone) AndAlso Not US.ValidatePhoneNumber(m_Phone) Then
                    AddValidationError("Phone", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, MessageType.Erratum)
                End If
            Case "Fax"
                If Not String.IsNullOrEmpty(m_Fax) AndAlso Not US.ValidatePhoneNumber(m_Fax) Then
                    AddValidationError("Fax", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFaxFormat, MessageType.Erratum)
                End If
            Case "EmailAddress"
                If Not String.IsNullOrEmpty(m_EmailAddress) Then
                    m_EmailAddress = m_EmailAddress.Trim
                    If Not US.ValidateEmail(m_EmailAddress) Then
                        AddValidationError("EmailAddress", StringTable.ValidationErrorMessages.Email.InvalidFormat, MessageType.Erratum)
                    End If
                End If
            Case "Address"
                ' Delegates to the nested address view model, clearing and re-running its own
                ' checks.
                Address.ClearAllValidationErrors()
                Address.CheckPreSaveValidation()
        End Select
        RaisePropertyChanged(propertyName)
    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        ' Address checks run first and only when an address is required. Each field is then
        ' validated only if HasBeenValidated reports it has not been checked yet.
        If m_IsAddressRequired Then m_Address.CheckPreSaveValidation()
        If Not HasBeenValidated("Name") Then Validate("Name")
        If Not HasBeenValidated("Phone") Then Validate("Phone")
        If Not HasBeenValidated("Fax") Then Validate("Fax")
        If Not HasBeenValidated("EmailAddress") Then Validate("EmailAddress")
        If Not HasBeenValidated("Address") Then Validate("Address")
    End Sub

    ''' <summary>
    ''' Removes address field keys from this view model's own error list after the address stops
    ''' being required. The summary hides only when no errors remain, including those merged from
    ''' the address.
    ''' </summary>
    Private Sub ClearValidationErrosOfAddress()
        ClearValidationErrors("StreetAddress1")
        ClearValidationErrors("City")
        ClearValidationErrors("State")
        ClearValidationErrors("County")
        ClearValidationErrors("ZipCode")
        If ValidationErrors.Count = 0 Then
            IsValidationErrorSummaryVisible = False
        End If
        RaisePropertyChanged()
    End Sub

    Public Overrides ReadOnly Property ValidationErrors() As IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            ' Appends the nested address errors so anything enumerating ValidationErrors, such as
            ' the count check above, sees them too.
            Dim errors = MyBase.ValidationErrors
            errors = errors.Concat(m_Address.ValidationErrors)
            Return errors
        End Get
    End Property


    ''' <summary>
    ''' Needs a valid Name and an address that passes the print-only checks. A label is added only
    ''' when StreetAddress1 is not empty, so an address without a street opens the popup with no
    ''' labels.
    ''' </summary>
    Protected Sub OnPrintMailingAddress(Parameter As Model.Address)
        'Prepare and show mailing labels pop up
        Dim IsValid As Boolean = True
        Validate("Name")
        If HasError("Name") Then
            IsValid = False
        End If

        Me.Address.ClearAllValidationErrors()
        Me.Address.ValidateNotRequiredForPrintOnly()

        If Not Me.Address.IsValid Then
            IsValid = False
        End If
        If IsValid Then
            Dim lstMailingLabels As New List(Of MailingLabel)
            If Me.Address.Address.StreetAddress1.Length > 0 Then
                lstMailingLabels.Add(New MailingLabel With {.MailingAddress = Me.Address.Address, .Name = Me.Name, .ContactTitle = String.Empty})
            End If
            PrintLabels = New PrintLabels(lstMailingLabels)
            PrintLabels.ShowPopup = True
            ' Each PrintLabels popup is a new instance, so the handler is attached to it here.
            AddHandler PrintLabels.PrintButtonPressed, AddressOf OnPrintLabelsPopupClosed
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Sets ShowPopup back to True and posts a status message once labels have been printed or
    ''' exported.
    ''' </summary>
    Private Sub OnPrintLabelsPopupClosed()
        ShowPopup = True
        PostStatusMessage("Mailing Label Print/Export Complete")
    End Sub

    Public Overloads ReadOnly Property BPSaveCommand() As ICommand
        Get
            ' A new command is built on each read, and Save is enabled only while the page is not
            ' read-only.
            Return New RelayCommand(AddressOf OnSave, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public Overloads ReadOnly Property BPCancelCommand() As ICommand
        Get
            ' Cancel has no enable condition and routes through the dirty-page confirmation in
            ' OnCancel.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

End Class
