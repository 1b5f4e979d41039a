' Backs the new-vendor pre-screen. Most property setters store the value, some validate at once,
' and they mark the page dirty and raise change notifications. Name and SNAPID are also copied
' into a model Vendor that is used for duplicate checks. Saving runs ValidateCheck, then a SNAP ID
' duplicate check, then an address duplicate check: a match opens the ExistingVendor popup, and no
' match publishes navigation to "VendorApplication" with a Vendor built from this screen. The
' address control's errors are merged into this class's ValidationErrors, and its print-label
' event starts the mailing-label popup.
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Model

''' <summary>
''' Manages Vendor Pre-Vendor Screen properties and their related Business and Validation Logic.
''' </summary>
''' <remarks></remarks>
Public Class VendorPreScreen
    Inherits ViewModelBase
    Implements INotShowVendorHeader

#Region "Fields"
    Private m_VendorVMForEdit As Vendor

#End Region

#Region "Data Properties"

    Public Property VendorVMForEdit() As Vendor
        Get
            Return m_VendorVMForEdit
        End Get
        Set(ByVal value As Vendor)
            m_VendorVMForEdit = value
        End Set
    End Property
    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            ' The field is set before Validate because Validate reads Name through the property.
            ' The model gets the raw, untrimmed name.
            Validate("Name")
            m_VendorModel.Name = value
            PageIsDirty = True
            RaisePropertyChanged("Name")
        End Set
    End Property
    Private m_SNAPID As String
    Public Property SNAPID() As String
        Get
            Return m_SNAPID
        End Get
        Set(ByVal value As String)
            m_SNAPID = value
            'Trim leading and trailing spaces
            m_VendorModel.VendorSNAPId = value.Trim()
            PageIsDirty = True
            RaisePropertyChanged("SNAPID")
        End Set
    End Property
    Private m_FederalTaxID As String
    Public Property FederalTaxID() As String
        Get
            Return m_FederalTaxID
        End Get
        Set(ByVal value As String)
            m_FederalTaxID = value
            ' Unlike Name and SNAPID, the tax ID is kept only in this view model's field and is
            ' not written to m_VendorModel here.
            Validate("FederalTaxID")
            PageIsDirty = True
            RaisePropertyChanged("FederalTaxID")
        End Set
    End Property
    Private m_StateTaxID As String
    Public Property StateTaxID() As String
        Get
            Return m_StateTaxID
        End Get
        Set(ByVal value As String)
            m_StateTaxID = value
            ' StateTaxID and FoodPermitNumber only mark the page dirty. They raise no
            ' PropertyChanged and run no validation.
            PageIsDirty = True
        End Set
    End Property

    Private m_FoodPermitNumber As String
    Public Property FoodPermitNumber() As String
        Get
            Return m_FoodPermitNumber
        End Get

        Set(ByVal value As String)
            m_FoodPermitNumber = value
            PageIsDirty = True
        End Set
    End Property

    Private m_StoreTypes As List(Of VendorStoreType)
    Public Property StoreTypes() As List(Of VendorStoreType)
        Get
            Return m_StoreTypes
        End Get
        Set(ByVal value As List(Of VendorStoreType))
            m_StoreTypes = value
        End Set
    End Property

    Private m_StoreType As VendorStoreType
    Public Property StoreType() As VendorStoreType
        Get
            Return m_StoreType
        End Get
        Set(ByVal value As VendorStoreType)
            m_StoreType = value
            PageIsDirty = True
            RaisePropertyChanged("StoreType")
        End Set
    End Property

    Private m_VendorParents As List(Of Model.VendorParent)
    Public Property VendorParents() As List(Of Model.VendorParent)
        Get
            Return m_VendorParents
        End Get
        Set(ByVal value As List(Of Model.VendorParent))
            m_VendorParents = value
        End Set
    End Property

    Private m_SelectedVendorParent As Integer
    Public Property SelectedVendorParent() As Integer
        Get
            Return m_SelectedVendorParent
        End Get
        Set(ByVal value As Integer)
            m_SelectedVendorParent = value
        End Set
    End Property

    ''' <summary>
    ''' Created when the field is initialised, with EBT validation on, so the constructor can attach
    ''' its print-label handler to it.
    ''' </summary>
    Private m_PhysicalAddress As New AddressControlVM With {.IsEBTValidationEnabled = True}
    Public Property PhysicalAddress() As AddressControlVM
        Get
            Return m_PhysicalAddress
        End Get
        Set(ByVal value As AddressControlVM)
            m_PhysicalAddress = value
            RaisePropertyChanged("PhysicalAddress")
        End Set
    End Property

    Private m_Phone As String
    Public Property Phone() As String
        Get
            Return m_Phone
        End Get
        Set(ByVal value As String)
            m_Phone = value
            Validate("Phone")
            PageIsDirty = True
            RaisePropertyChanged("Phone")
        End Set
    End Property

    Private m_Fax As String
    Public Property Fax() As String
        Get
            Return m_Fax
        End Get
        Set(ByVal value As String)
            m_Fax = value
            Validate("Fax")
            PageIsDirty = True
            RaisePropertyChanged("Fax")
        End Set
    End Property

    Private m_LocalAgencies As List(Of LocalAgency)
    Public Property LocalAgencies() As List(Of LocalAgency)
        Get
            Return m_LocalAgencies
        End Get
        Set(ByVal value As List(Of LocalAgency))
            m_LocalAgencies = value
        End Set
    End Property

    Private m_SelectedLocalAgency As LocalAgency
    Public Property SelectedLocalAgency() As LocalAgency
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(ByVal value As LocalAgency)
            m_SelectedLocalAgency = value
        End Set
    End Property

    ''' <summary>
    ''' Shown only when OnStoreTypeChange selects a store type named "Corporation".
    ''' </summary>
    Private m_VendorParentVisible As Boolean = False
    Public Property VendorParentVisible() As Boolean
        Get
            Return m_VendorParentVisible
        End Get
        Set(ByVal value As Boolean)
            m_VendorParentVisible = value
            RaisePropertyChanged("VendorParentVisible")
        End Set
    End Property

    ''' <summary>
    ''' Receives Name and trimmed SNAPID from their setters. OnSave runs the duplicate checks on it
    ''' and sets its CurrentPhysicalAddress.
    ''' </summary>
    Private m_VendorModel As New Tormevo.Model.Vendor
    Public ReadOnly Property VendorModel() As Tormevo.Model.Vendor
        Get
            Return m_VendorModel
        End Get
    End Property

    ''' <summary>
    ''' Set by ValidateCheck when the phone is too short. Validate("Phone") resets it on the next
    ''' phone edit.
    ''' </summary>
    Private m_PhoneNumberError As Boolean = False
    Public Property PhoneNumberError() As Boolean
        Get
            Return m_PhoneNumberError
        End Get
        Set(ByVal value As Boolean)
            m_PhoneNumberError = value
            RaisePropertyChanged("PhoneNumberError")
        End Set
    End Property

    Private m_FaxNumberError As Boolean = False
    Public Property FaxNumberError() As Boolean
        Get
            Return m_FaxNumberError
        End Get
        Set(ByVal value As Boolean)
            m_FaxNumberError = value
            RaisePropertyChanged("FaxNumberError")
        End Set
    End Property

    ''' <summary>
    ''' Set only in the constructor, from the EBT setting. When true, both the setter check and
    ''' ValidateCheck require a federal tax ID.
    ''' </summary>
    Private m_FedIDRequired As Boolean
    Public Property FedIDRequired() As Boolean
        Get
            Return m_FedIDRequired
        End Get
        Set(ByVal value As Boolean)
            m_FedIDRequired = value
            RaisePropertyChanged("FedIDRequired")
        End Set
    End Property

    Private m_PrintLabelsPopup As PrintLabels
    Public Property PrintLabels() As PrintLabels
        Get
            Return m_PrintLabelsPopup
        End Get
        Set(ByVal value As PrintLabels)
            m_PrintLabelsPopup = value
            RaisePropertyChanged("PrintLabels")
        End Set
    End Property

    Private m_ExistingVendor As ExistingVendor
    Public Property ExistingVendor() As ExistingVendor
        Get
            Return m_ExistingVendor
        End Get
        Set(ByVal value As ExistingVendor)
            m_ExistingVendor = value
            RaisePropertyChanged("ExistingVendor")
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()


        HelpLink = Help.New_Vendor
        LocalAgencies = Tormevo.Model.Vendor.GetLocalAgencies()  'from workstation db only 
        StoreTypes = ConfigurationVM.VendorStoreTypes.ToList()
        VendorParents = Model.VendorParent.GetvendorParentAll.ToList 'from workstation db only 

        If SystemConfiguration.Current.IsEBTEnabled Then
            ' The value is written to the field, so no FedIDRequired change notification is raised
            ' during construction.
            m_FedIDRequired = True
        End If
        ' Removing before adding keeps exactly one subscription to the address control's print
        ' event.
        RemoveHandler PhysicalAddress.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        AddHandler PhysicalAddress.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress

        ListenforErrorChanges = True
    End Sub
#End Region

#Region "Commands"
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            ' Each read of a command property creates a new RelayCommand. OnSave and OnCancel
            ' ignore their argument.
            Return New RelayCommand(Sub() OnSave(Nothing))

        End Get
    End Property


    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(Sub() OnCancel(Nothing))

        End Get
    End Property


    Public ReadOnly Property NavToVendorParent() As ICommand
        Get
            Return New RelayCommand(Sub(param) OnNavToVendorParent(param))
        End Get
    End Property

    Public ReadOnly Property StoreTypeChange() As ICommand
        Get
            Return New RelayCommand(Sub(p) OnStoreTypeChange(p))
        End Get
    End Property

#End Region

#Region "Command Implementations"


    Private Sub OnSave(ByVal NavigateTo As Object)
        ' The errors are cleared and the summary hidden up front. The summary is shown again only
        ' if ValidateCheck fails.
        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False

        If ValidateCheck() Then

            '----get all duplicate vend, check if it has only duplicate SNAP ID
            ' Display a message when the user enters a new vendor with the same SNAPID as an existing vendor
            '"Vendor ABC with Snap ID 111111 already exists"

            '"Vendor XYZ with Snap Id 222222 & WIC ID 3555 already exists"
            If Not String.IsNullOrEmpty(m_VendorModel.VendorSNAPId) Then
                ' The SNAP check runs only when the trimmed SNAP ID is non-empty. A result that is
                ' Nothing or has ID 0 counts as no duplicate.
                Dim dupSNAP = m_VendorModel.DuplicateSNAPIDCheck

                If dupSNAP IsNot Nothing AndAlso dupSNAP.ID <> 0 Then

                    ' The message names the existing vendor and adds its WIC ID when it has one.
                    ' Exit Sub then stops the save, so no address check or navigation follows and
                    ' the page stays dirty.
                    If Not String.IsNullOrEmpty(dupSNAP.WicId) Then
                        ShowMessageBox("Vendor " & dupSNAP.Name & " with WIC ID " & dupSNAP.WicId & " and SNAP ID " & SNAPID & " already exists", "SNAP ID Already Exists", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnMessageBoxClosed, False)
                    Else
                        ShowMessageBox("Vendor " & dupSNAP.Name & " with SNAP ID " & SNAPID & " already exists", "SNAP ID Already Exists", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnMessageBoxClosed, False)
                    End If
                    Exit Sub

                End If
            End If


            ' The duplicate search runs before the current address is assigned to the model. The
            ' dirty flag is cleared before either branch, and the popup's Cancel handler sets it
            ' again.
            Dim DupVendors = m_VendorModel.FindDuplicateVendors(PhysicalAddress.Address)
            PageIsDirty = False
            m_VendorModel.CurrentPhysicalAddress = PhysicalAddress.Address
            If (DupVendors IsNot Nothing AndAlso DupVendors.Count > 0) Then
                ' A new popup is built for each save with duplicates, and the three handlers are
                ' attached to that new instance.
                ExistingVendor = New ExistingVendor(DupVendors, Me)
                ExistingVendor.ShowPopup = True
                AddHandler ExistingVendor.ContinueButtonPressed, AddressOf OnContinueExistingVendorPopup
                AddHandler ExistingVendor.OpenButtonPressed, AddressOf OnOpenExistingVendorPopup
                AddHandler ExistingVendor.CancelButtonPressed, AddressOf OnCancelExistingVendorPopup
                RaisePropertyChanged("ExistingVendor")
            Else
                ' With no duplicates, this publishes navigation to the "VendorApplication" view,
                ' passing a Vendor constructed from this screen.
                Dim vend As New Vendor(Me)
                Dim payload As New Events.NavMgrNavigationPayload With {.View = "VendorApplication", .ViewModel = vend}
                EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent).Publish(payload)
            End If
        Else
            IsValidationErrorSummaryVisible = True
            RaisePropertyChanged()
        End If
    End Sub

    Private Sub OnContinueExistingVendorPopup()
        ' Continuing despite duplicates leads to the same navigation as the no-duplicate branch in
        ' OnSave.
        Dim vend As Vendor = New Vendor(Me)
        Dim payload As New Events.NavMgrNavigationPayload With {.View = "VendorApplication", .ViewModel = vend}
        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent).Publish(payload)

        RaisePropertyChanged("ExistingVendor")

    End Sub

    Private Sub OnCancelExistingVendorPopup()
        ' Returning to the form restores the dirty flag that OnSave cleared and hides the popup.
        PageIsDirty = True
        Me.ExistingVendor.ShowPopup = False
        RaisePropertyChanged("ExistingVendor")
    End Sub

    Private Sub OnOpenExistingVendorPopup()
        ' Only refreshes the ExistingVendor binding; this handler does not navigate.
        RaisePropertyChanged("ExistingVendor")
    End Sub

    ''' <summary>
    ''' Callback for the duplicate-SNAP message box; no action follows after the message is
    ''' dismissed.
    ''' </summary>
    Private Sub OnMessageBoxClosed(e As MessageBoxButtonPressedEventArgs)
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Publishes a navigate-back event without validating or saving.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub

    Private Sub OnNavToVendorParent(ByVal param As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish("VendorParent")
    End Sub

    ''' <summary>
    ''' The parameter must be EventParameters. Its CommandParameter is converted with CInt and
    ''' compared with each store type ID, and the last match becomes StoreType. For example, a
    ''' parameter of 3 selects the type with ID 3, and the parent picker is shown only if that
    ''' type's Name is "Corporation". If no ID matches, StoreType keeps its earlier value and the
    ''' name check runs on that.
    ''' </summary>
    Private Sub OnStoreTypeChange(ByVal e As Object)
        Dim p As EventParameters
        p = CType(e, EventParameters)
        If Not IsNothing(p.CommandParameter) Then
            Dim i As Integer
            For i = 0 To StoreTypes.Count - 1 Step 1
                If StoreTypes.Item(i).ID = CInt(p.CommandParameter) Then
                    Me.StoreType = Me.StoreTypes.Item(i)
                End If
            Next i
            If Me.StoreType.Name = "Corporation" Then
                VendorParentVisible = True
            Else
                VendorParentVisible = False
            End If
        End If
    End Sub

    Protected Sub OnPrintMailingAddress(ByVal Parameter As Address)
        Dim DoPrint As Boolean = True

        ' Only the name and the address control are checked before printing. Phone, fax and the
        ' tax ID are ignored here.
        Validate("Name")

        If HasError("Name") Then
            DoPrint = False
        End If
        If Not PhysicalAddress.IsValid Then DoPrint = False

        If DoPrint Then
            Dim labels As New List(Of MailingLabel)
            ' A label is added only when StreetAddress1 is non-empty. Otherwise the popup opens
            ' with an empty list.
            If PhysicalAddress.Address.StreetAddress1.Length > 0 Then
                labels.Add(New MailingLabel With {.MailingAddress = PhysicalAddress.Address, .Name = Name, .ContactTitle = String.Empty})
            End If


            Me.PrintLabels = New PrintLabels(labels)

            Me.PrintLabels.ShowPopup = True
            ' The handler is attached to each new popup and posts a status message when printing
            ' finishes.
            AddHandler Me.PrintLabels.PrintButtonPressed, AddressOf OnPrintLabelsPopupClosed
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnPrintLabelsPopupClosed()
        PostStatusMessage("Mailing Label Print/Export Complete")
    End Sub
#End Region

#Region "Validation"

    ''' <summary>
    ''' Checking Phone resets PhoneNumberError and checking Fax resets FaxNumberError.
    ''' Editing another field leaves flags that ValidateCheck set. Phone and fax need at least
    ''' 10 characters when given: "555123" fails, empty passes, and longer values have no limit.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)
        If String.Equals(propertyName, "Phone") Then PhoneNumberError = False
        If String.Equals(propertyName, "Fax") Then FaxNumberError = False
        If String.Equals(propertyName, "Phone") Then
            ' Len returns 0 for Nothing, so a missing number passes. Only a value of length 1 to 9
            ' fails.
            If Len(m_Phone) < 10 AndAlso Len(m_Phone) <> 0 Then
                AddValidationError("Phone", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, MessageType.Erratum)
                RaisePropertyChanged("Phone")
            End If
        ElseIf String.Equals(propertyName, "Fax") Then
            If Len(m_Fax) < 10 AndAlso Len(m_Fax) <> 0 Then
                AddValidationError("Fax", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFaxFormat, MessageType.Erratum)
                RaisePropertyChanged("Fax")
            End If
        ElseIf String.Equals(propertyName, "Name") Then
            ' Len(Nothing) is 0, so this test is the same as an empty-name check. The
            ' non-short-circuit Or still evaluates safely.
            If IsNothing(Name) Or Len(Name) = 0 Then
                AddValidationError("Name", StringTable.Vendor.ValidationErrorMessages.VendorName, MessageType.Erratum)
                RaisePropertyChanged("Name")
            End If
        ElseIf String.Equals(propertyName, "FederalTaxID") Then
            ' Without FedIDRequired the federal tax ID is never flagged.
            If FedIDRequired Then
                If IsNothing(FederalTaxID) Or Len(FederalTaxID) = 0 Then
                    AddValidationError("FederalTaxID", StringTable.Vendor.ValidationErrorMessages.FederalTaxID, MessageType.Erratum)
                    RaisePropertyChanged("FederalTaxID")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts from a clean slate and lets the address control add its own pre-save errors. Those
    ''' count here through the overridden ValidationErrors. The federal tax ID is checked here
    ''' when FedIDRequired, as in its setter.
    ''' </summary>
    Private Function ValidateCheck() As Boolean
        ClearAllValidationErrors()
        PhysicalAddress.CheckPreSaveValidation()
        If IsNothing(Name) Or Len(Name) = 0 Then
            AddValidationError("Name", StringTable.Vendor.ValidationErrorMessages.VendorName, MessageType.Erratum)
        End If
        If FedIDRequired AndAlso (IsNothing(FederalTaxID) OrElse Len(FederalTaxID) = 0) Then
            AddValidationError("FederalTaxID", StringTable.Vendor.ValidationErrorMessages.FederalTaxID, MessageType.Erratum)
        End If

        ' The length counts every character, so punctuation counts too. For example, "(555) 123"
        ' (9 characters) fails, while "5551234567" passes. The error flag is set so the view can
        ' highlight the field.
        If Len(m_Phone) > 0 And Len(m_Phone) < 10 Then
            AddValidationError("Phone", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, MessageType.Erratum)
            PhoneNumberError = True
        End If
        If Len(m_Fax) > 0 And Len(m_Fax) < 10 Then
            AddValidationError("Fax", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFaxFormat, MessageType.Erratum)
            FaxNumberError = True
        End If

        ' The count includes the address control's errors added by CheckPreSaveValidation, because
        ' ValidationErrors is overridden below.
        If ValidationErrors.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            ' Combines this view model's errors with the address control's, so callers see a
            ' single list.
            Dim AllErrors As IEnumerable(Of Tuple(Of String, MessageType)) = MyBase.ValidationErrors

            If PhysicalAddress IsNot Nothing Then
                AllErrors = AllErrors.Concat(PhysicalAddress.ValidationErrors)
            End If
            Return AllErrors
        End Get
    End Property

#End Region

End Class
