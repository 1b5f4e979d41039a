' Edits one grocery supplier's name, phone and optional address in a popup, and saves the record.
' It runs either from a Vendor view model or on its own with only a vendor id. Initialize copies
' the model's values into backing fields. The property setters validate each field as it changes.
' OnSave runs the pre-save checks, writes the fields back into the model, persists it, then
' refreshes the vendor or raises OnGrocerySupplierListChanged. Switching IsAddressRequired swaps
' the real address view model for a blank placeholder and stashes the real one in _TempAddress.
' Printing a mailing label validates the name and address, then opens a PrintLabels popup whose
' print action reopens this popup.
Imports System.ComponentModel
Imports System.Windows
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Common
Imports System.Windows.Input

Public Class GrocerySupplier
    Inherits ViewModelBase

    ''' <summary>
    ''' Raised only by OnSave in popup mode (m_useAsPopup True). It carries the model object
    ''' returned by InsertOrUpdateGrocerySupplier.
    ''' </summary>
    Public Event OnGrocerySupplierListChanged(ByVal model As Tormevo.Model.GrocerySupplier)

#Region " == Member Vars == "
    ''' <summary>
    ''' Edited values live here, apart from the model, until OnSave copies them back, so cancelling
    ''' leaves the model as it was.
    ''' </summary>
    Private m_Phone As String
    Private m_Name As String

    Private m_ShowPopup As Boolean
    Private m_IsAddressRequired As Boolean
    Private m_Address As AddressControlVM
    Private m_GrocerySupplierModel As Tormevo.Model.GrocerySupplier
    ''' <summary>
    ''' Set only by the Vendor constructor. OnSave and the Name duplicate check use it only when
    ''' m_useAsPopup is False.
    ''' </summary>
    Private m_Vendor As Vendor
    ''' <summary>
    ''' Chooses where OnSave reports the result and whether Name validation can run the
    ''' duplicate-name check.
    ''' </summary>
    Private m_useAsPopup As Boolean = False
    Private m_GrocerySupplierList As List(Of Model.GrocerySupplier)
    'should not be created unless it's needed
    Private m_PrintLabelsPopup As PrintLabels

    'This _AddressId is used to get previous Address from db if user switch from Non-required to Required Address in Vendor page.
    Private _AddressID As Nullable(Of Integer)

    'To maintain address vm that is used to get previous address in vendor page
    Private _TempAddress As AddressControlVM

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Vendor-page mode: after a save, the vendor reloads its supplier list or updates its selected
    ''' supplier.
    ''' </summary>
    Public Sub New(ByRef Vendor As Vendor, ByVal GroceySupplier As Model.GrocerySupplier)
        m_Vendor = Vendor
        m_GrocerySupplierModel = GroceySupplier
        Initialize()
        ' Initialize writes the backing fields directly, not the properties, so loading values
        ' neither validates nor marks the page dirty.
        ListenforErrorChanges = True
    End Sub

    Public Sub New(ByVal VendorId As Integer, ByVal GroceySupplier As Model.GrocerySupplier)
        ' Set before Initialize so that every later Validate and OnSave call takes the popup path,
        ' which never reads m_Vendor.
        m_useAsPopup = True
        m_GrocerySupplierModel = GroceySupplier
        Initialize()
        ListenforErrorChanges = True
    End Sub

#End Region

#Region " == Public Properties == "

#Region "Pass through to Model"

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            ' Only the Name setter marks the page dirty. That flag makes OnCancel ask for
            ' confirmation before closing.
            ClearValidationErrors("Name")
            m_Name = value
            Validate("Name")
            PageIsDirty = True
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return m_Phone
        End Get
        Set(value As String)
            ClearValidationErrors("Phone")
            m_Phone = value
            Validate("Phone")
            RaisePropertyChanged("Phone")
        End Set
    End Property

#End Region
    ''' <summary>
    '''    Checks if the validation of  address is active or not 
    ''' </summary>
    ''' <value>boolean</value>
    ''' <returns>m_Address.IsValidationActive</returns> 
    Public Property IsValidatonActive() As Boolean
        Get
            Return m_Address.IsValidationActive
        End Get
        Set(ByVal value As Boolean)
            m_Address.IsValidationActive = value
            RaisePropertyChanged("IsValidationActive")
        End Set
    End Property

    ''' <summary>
    ''' Returns Address ID
    ''' </summary>
    ''' <value> Nullable Integer</value>
    ''' <returns>Address ID</returns> 
    Public Property AddressID As Nullable(Of Integer)
        Get
            Return _AddressID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _AddressID = value
        End Set
    End Property

    Public Property Address As AddressControlVM
        Get
            Return m_Address
        End Get
        Set(value As AddressControlVM)
            m_Address = value
            RaisePropertyChanged("Address")
        End Set
    End Property
    ''' <summary>
    '''   Used to store the details of grocery supplier Model
    ''' </summary>
    ''' <value>type of value</value>
    ''' <returns>returns member variable of GroceySupplier Model</returns> 
    Public Property GrocerySupplierModel() As Tormevo.Model.GrocerySupplier
        Get
            Return m_GrocerySupplierModel
        End Get
        Set(value As Tormevo.Model.GrocerySupplier)
            m_GrocerySupplierModel = value
            RaisePropertyChanged("GrocerySupplierModel")
        End Set
    End Property
    ''' <summary>
    '''   Used to show popup
    ''' </summary>
    ''' <value>boolean</value>
    ''' <returns>Boolean</returns> 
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
    '''   Checks if Address is required or not
    ''' </summary>
    ''' <value>boolean</value>
    ''' <returns>returns member variable m_IsAddressRequired</returns> 
    Public Property IsAddressRequired() As Boolean
        Get
            Return m_IsAddressRequired
        End Get
        Set(value As Boolean)
            ' Turning the flag off stashes the real address view model in _TempAddress and shows a
            ' blank one. Turning it on again restores the stashed one, or keeps the blank one if
            ' none was stashed. Either way, validation on the shown address follows the flag.
            m_IsAddressRequired = value

            If m_IsAddressRequired Then
                If _TempAddress IsNot Nothing Then
                    m_Address = _TempAddress
                End If
            Else
                If m_Address IsNot Nothing Then
                    _TempAddress = m_Address
                    m_Address = New AddressControlVM(New Address(), AddressType.Administrative, False)
                    ' Address returns m_Address, so the print handler is attached to the new blank
                    ' view model. Removing it first keeps it from being attached twice.
                    RemoveHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
                    AddHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
                End If
                ' Clears address-field errors recorded on this view model, so an address that is
                ' no longer required stops blocking the save.
                ClearValidationErrosOfAddress()
            End If
            ' m_Address is never Nothing here, because Initialize creates one in every branch.
            m_Address.IsValidationActive = m_IsAddressRequired
            ' Both names are raised because the Address instance itself may have been swapped, and
            ' the view must rebind to it.
            RaisePropertyChanged("IsAddressRequired", "Address")
        End Set
    End Property

#Region "Print labels Poup"
    Public Property PrintLabels As PrintLabels
        Get
            Return m_PrintLabelsPopup
        End Get
        Set(value As PrintLabels)
            m_PrintLabelsPopup = value
            RaisePropertyChanged("PrintLabels")
        End Set
    End Property


#End Region
#End Region

#Region " == Events to the View == "

    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()

#End Region

#Region " == Commands == "

    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            ' Each read builds a new RelayCommand. It can execute only while the page is not
            ' read-only.
            Return New RelayCommand(AddressOf OnSave, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region " == Private Methods == "

#Region "Constructors"
    ''' <summary>
    '''    Assign initial values to properties.
    ''' </summary>
    Private Sub Initialize()

        HelpLink = Help.Grocery_Supplier
        If m_GrocerySupplierModel IsNot Nothing Then
            m_Name = m_GrocerySupplierModel.Name
            ' The required flag comes from the model, but address validation is switched on by
            ' whether an address exists, not by this flag.
            m_IsAddressRequired = m_GrocerySupplierModel.IsAddressRequired

            'some Grocery Suppliers do not have phones associated with them
            If m_GrocerySupplierModel.Phone IsNot Nothing Then
                m_Phone = m_GrocerySupplierModel.Phone.Number
            Else
                m_Phone = Nothing
            End If

            'address from GrocerySupplier record
            If m_GrocerySupplierModel.Address IsNot Nothing Then
                ' An existing address starts with validation on. A missing one gets a blank
                ' Address with validation off.
                m_Address = New AddressControlVM(m_GrocerySupplierModel.Address, AddressType.Administrative, False)
                m_Address.IsValidationActive = True
            Else 'no address assigned to this GrocerySupplier, create a new one
                m_Address = New AddressControlVM(New Address(), AddressType.Administrative, False)
                m_Address.IsValidationActive = False
            End If
        Else 'no GrocerySupplier at all, create all new objects
            m_Address = New AddressControlVM(New Address(), AddressType.Administrative, False)
            m_Address.IsValidationActive = False
        End If

        ' Remove-then-add keeps exactly one subscription even if Initialize runs against an
        ' address that already has the handler.
        RemoveHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        AddHandler Address.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
    End Sub
#End Region

#Region "Onward Handlers"

    ''' <summary>
    ''' Handles cancel event
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' A clean or read-only page skips the prompt and is treated as if No was chosen: the popup
        ' closes without saving.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    ''' <summary>
    ''' Confirms cancel or close
    ''' </summary>
    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' Yes saves, and the popup closes only if validation passes. No closes without saving.
        ' Cancel changes nothing, so the popup stays open.
        If e.Result = Windows.MessageBoxResult.No Then
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)
        End If
    End Sub

#End Region

#Region "Save and Validation"
    ''' <summary>
    '''   Handles the save event
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)
        'Clear all validation errors
        ClearAllValidationErrors()

        'Check all validation errors
        CheckPreSaveValidation()

        'Verify the page is valid for saving
        If IsValid Then
            ' Cleared before persisting. The catch below sets it back to True and rethrows, so a
            ' failed save leaves the page dirty.
            PageIsDirty = False
            Dim isNew As Boolean = False
            ' A missing model means a new supplier is being created.
            If m_GrocerySupplierModel Is Nothing Then
                m_GrocerySupplierModel = New Tormevo.Model.GrocerySupplier
                isNew = True
            End If
            m_GrocerySupplierModel.Name = m_Name

            ' A phone that is Nothing or only whitespace removes any existing Phone object.
            ' Otherwise the number is stored with type id 1 and both call flags off.
            If m_Phone IsNot Nothing AndAlso m_Phone.Trim.Length > 0 Then
                    If m_GrocerySupplierModel.Phone Is Nothing Then
                        m_GrocerySupplierModel.Phone = New Tormevo.Model.Phone
                    End If
                    m_GrocerySupplierModel.Phone.Number = m_Phone
                    m_GrocerySupplierModel.Phone.PhoneTypeID = 1
                    m_GrocerySupplierModel.Phone.IsDoNotCall = False
                    m_GrocerySupplierModel.Phone.IsAutoDial = False

            Else
                If m_GrocerySupplierModel.Phone IsNot Nothing Then
                    m_GrocerySupplierModel.Phone = Nothing
                End If
            End If


            ' The address is attached only when it is required. Otherwise the saved supplier has
            ' no address, even if the blank placeholder holds typed text.
            If Not m_Address.Address Is Nothing And m_IsAddressRequired = True Then
                m_GrocerySupplierModel.Address = m_Address.Address
            Else
                m_GrocerySupplierModel.Address = Nothing
            End If

            Try

                ' The model is replaced by the object the call returns, so the vendor refresh and
                ' the event below both get the persisted version.
                m_GrocerySupplierModel = Tormevo.Model.GrocerySupplier.InsertOrUpdateGrocerySupplier(m_GrocerySupplierModel)

            Catch ex As Exception
                PageIsDirty = True
                Throw
            End Try

            ' A new vendor reloads all suppliers. An existing vendor only swaps the model into its
            ' selected supplier, and only if one is selected.
            If Not m_useAsPopup Then
                'we've already saved the model, reload it in vendor page
                If m_Vendor.IsNew Then
                    m_Vendor.GetAllGrocerySupplier()
                Else
                    If Not m_Vendor.SelectedGrocerySupplier Is Nothing Then
                        m_Vendor.SelectedGrocerySupplier.GrocerySupplierModel = m_GrocerySupplierModel
                    End If
                End If
            Else
                RaiseEvent OnGrocerySupplierListChanged(m_GrocerySupplierModel)
            End If

            'Dismiss the popup 
            ShowPopup = False
        Else
            'Mark the page as dirty so save button stays enabled
            PageIsDirty = True

            'Show errors that were generated
            IsValidationErrorSummaryVisible = True
            Me.RaisePropertyChanged()
        End If
    End Sub

    ''' <summary>
    '''   Performs validation logic for a property
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        'Always clear the properties
        ClearValidationErrors(propertyName)
        ' Name is required. In vendor mode, for a new vendor, every stored supplier is fetched and
        ' compared case-insensitively through ToLower. For example, "Acme" against an existing
        ' "ACME" adds NameExists, once per match. Popup mode and existing vendors skip the
        ' duplicate check.
        Select Case propertyName
            Case "Name"
                If (m_Name Is Nothing OrElse String.IsNullOrEmpty(m_Name) OrElse Not m_useAsPopup) Then
                    If m_Name Is Nothing OrElse String.IsNullOrEmpty(m_Name) Then
                        AddValidationError(propertyName, StringTable.GrocerySupplier.ValidationErrorMessages.Name, MessageType.Erratum)
                    ElseIf m_Name IsNot Nothing Then
                        If m_Vendor.IsNew Then
                            Dim _list As IList(Of Tormevo.Model.GrocerySupplier) = DataServicesFactory.GetVendorDataservice().GetAllGrocerySuppliers()
                            For Each gs In _list
                                If (gs.Name.ToLower().Equals(m_Name.ToLower())) Then
                                    AddValidationError(propertyName, StringTable.GrocerySupplier.ValidationErrorMessages.NameExists, MessageType.Erratum)
                                End If
                            Next
                        End If
                    End If

                End If

            Case "Phone"
                ' Phone is optional. Only a non-empty value is checked against the US phone
                ' format.
                If Not String.IsNullOrEmpty(m_Phone) Then
                    If Not Tormevo.Framework.Formatting.US.ValidatePhoneNumber(m_Phone) Then
                        AddValidationError("Phone", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, MessageType.Erratum)
                    End If
                End If
        End Select
        ' Raised after the errors change so that bound error displays for this property refresh.
        RaisePropertyChanged(propertyName)
    End Sub

    ''' <summary>
    ''' Address fields are checked only when the address is required. Name and Phone are validated
    ''' here only if HasBeenValidated reports that they have not been checked yet.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        'Validate ALL address information
        If m_IsAddressRequired Then
            'Validate ALL address information
            m_Address.ClearAllValidationErrors()
            m_Address.CheckPreSaveValidation()
        End If
        If Not HasBeenValidated("Name") Then
            Validate("Name")
        End If
        If Not HasBeenValidated("Phone") Then
            Validate("Phone")
        End If
    End Sub
    ''' <summary>
    ''' Method to clear validation errors, if IsAddressRequired is false
    ''' </summary>
    Private Sub ClearValidationErrosOfAddress()
        ' Removes these five keys from this view model's own errors. The summary is hidden only
        ' when the combined list, address view model errors included, is empty.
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
    ''' <summary>
    ''' Appends the current address view model's errors to this view model's own. After a swap to
    ''' the placeholder, errors on the stashed address are not included.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim errors_ As IEnumerable(Of Tuple(Of String, MessageType)) = MyBase.ValidationErrors
            errors_ = errors_.Concat(m_Address.ValidationErrors)

            Return errors_
        End Get
    End Property

#End Region

#Region "Mailing Address and Print PopUp"
    ''' <summary>
    ''' Prints a mailing address to the venue. 
    ''' </summary>
    Protected Sub OnPrintMailingAddress(Parameter As Address)
        ' Name and address are both checked even when the first check fails, so that every error
        ' appears in the summary at once.
        Dim isValid As Boolean = True
        'validate the name because this is solely focused on printing to this address
        Validate("Name")
        If HasError("Name") Then
            isValid = False
        End If


        Address.ClearAllValidationErrors()
        ' Uses the address view model's print-only rules rather than CheckPreSaveValidation, so
        ' printing is allowed even when the address is not marked required.
        Address.ValidateNotRequiredForPrintOnly()
        If Not Address.IsValid Then
            isValid = False
        End If

        If isValid Then
            Dim _list As List(Of MailingLabel) = New List(Of MailingLabel)
            ' A label is added only when the first street line has text. Otherwise PrintLabels
            ' opens with an empty list.
            If Me.m_Address.Address.StreetAddress1.Length > 0 Then
                _list.Add(New MailingLabel() With {.MailingAddress = Address.Address, .Name = Name, .ContactTitle = String.Empty})
            End If
            ' Each print builds a new PrintLabels instance, and the close handler is attached to
            ' that instance.
            PrintLabels = New PrintLabels(_list)
            PrintLabels.ShowPopup = True
            AddHandler Me.PrintLabels.PrintButtonPressed, AddressOf Me.OnPrintLabelsPopupClosed
        Else
            'Show errors that were generated
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Handles PrintButtonPressed from the print popup. It reopens this supplier popup and posts a
    ''' completion status message.
    ''' </summary>
    Private Sub OnPrintLabelsPopupClosed()
        ' Closing the print popup reopens the supplier popup.
        ShowPopup = True
        PostStatusMessage("Mailing Label Print/Export Complete")
    End Sub

#End Region

#End Region

End Class
