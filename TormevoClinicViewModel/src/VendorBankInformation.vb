' Edits a vendor's bank name, account number and routing number. It loads the vendor's stored bank
' record, or starts a new record tied to the vendor's ID. Each field setter validates that field
' and marks the page dirty. The OK command clears errors and runs any pending validation. Only
' when the fields are valid does it copy them into the model record, save it, update the Banking
' step of the vendor authorization, start a background EBT update and navigate to the
' authorization page. Cancel navigates back without writing anything to the model record.
Imports System.ComponentModel

Public Class VendorBankInformation
    Inherits ViewModelBase

#Region " Events "

    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()

#End Region

#Region " Private Variables "

    ''' <summary>
    ''' Built only when an existing bank record is loaded, so it stays Nothing while a vendor has no
    ''' stored bank record.
    ''' </summary>
    Private m_AuditDetailsVM As AuditDetails
    Private m_Vendor As Model.Vendor
    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' The model record that gets saved; it receives the edited field values only inside
    ''' SaveBankInfo, so until then the fields below hold unsaved edits.
    ''' </summary>
    Private m_VendorBankInfo As Model.VendorBankInfo

    Private m_BankName As String
    Private m_BankRoutingNumber As String
    Private m_BankAccountNumber As String
    ''' <summary>
    ''' Identifies the vendor authorization whose Banking step is updated after each successful
    ''' save.
    ''' </summary>
    Private m_VendorAuthID As Integer

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor for the ViewModel
    ''' </summary>
    Public Sub New(Vendor As Model.Vendor, VendorAuthID As Integer)
        MyBase.New()
        HelpLink = Help.Vendor_Bank_Information
        m_VendorAuthID = VendorAuthID
        Initialize(Vendor)

    End Sub

#End Region

#Region " Properties "

    Public Property AuditDetailsVM As AuditDetails
        Get
            Return m_AuditDetailsVM
        End Get
        Set(value As AuditDetails)
            m_AuditDetailsVM = value
            RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public Property VendorBankInfo As Model.VendorBankInfo
        Get
            Return m_VendorBankInfo
        End Get
        Set(value As Model.VendorBankInfo)
            m_VendorBankInfo = value
        End Set
    End Property
    Public Property BankName As String
        Get
            Return m_BankName
        End Get
        Set(value As String)
            m_BankName = value
            ' Validation runs before PageIsDirty is set, and change notification for this field is
            ' raised only by Validate, and only when the name is blank.
            Validate("BankName")
            PageIsDirty = True
        End Set
    End Property

    Public Property BankRoutingNumber As String
        Get
            Return m_BankRoutingNumber
        End Get
        Set(value As String)
            m_BankRoutingNumber = value
            ' Unlike the other two fields, Validate always raises change notification for the
            ' routing number, whether it passes or fails.
            Validate("BankRoutingNumber")
            PageIsDirty = True
        End Set
    End Property

    Public Property BankAccountNumber As String
        Get
            Return m_BankAccountNumber
        End Get
        Set(value As String)
            m_BankAccountNumber = value
            Validate("BankAccountNumber")
            PageIsDirty = True
        End Set
    End Property

#End Region

#Region " Commands "

    Public ReadOnly Property BPOkCommand() As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is created on each read; it can execute only while the current
            ' user has update access to the Vendor security function.
            Return New RelayCommand(AddressOf OnSaveSettings, Function(o) SecurityManager.HasUpdateAccess(Model.SecurityFunctionType.Vendor, True))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region " Methods "


    Private Sub InitializeAuditDetails()
        AuditDetailsVM = New AuditDetails
        AuditDetailsVM.CreatedDate = m_VendorBankInfo.CreatedDate
        AuditDetailsVM.CreatedByUser = m_VendorBankInfo.CreatedBy
        AuditDetailsVM.LastModifiedDate = m_VendorBankInfo.LastModifiedDate
        AuditDetailsVM.LastModifiedByUser = m_VendorBankInfo.LastModifiedBy
    End Sub
    Private Sub Initialize(Vendor As Model.Vendor)
        m_Vendor = Vendor
        ' Loads the stored record by vendor ID; Nothing means the vendor has no bank record yet.
        m_VendorBankInfo = Model.VendorBankInfo.GetVendorBankInfo(m_Vendor.ID)
        If m_VendorBankInfo IsNot Nothing Then
            ' Backing fields are assigned directly, bypassing the setters, so loading neither runs
            ' validation nor marks the page dirty.
            m_BankName = m_VendorBankInfo.BankName
            m_BankAccountNumber = m_VendorBankInfo.BankAccountNumber
            m_BankRoutingNumber = m_VendorBankInfo.BankRoutingNumber
            InitializeAuditDetails()
        Else
            ' A fresh record carries only the vendor ID; SaveBankInfo stamps creation details
            ' whenever the record's ID is 0.
            m_VendorBankInfo = New Model.VendorBankInfo()
            m_VendorBankInfo.VendorID = Vendor.ID
        End If

    End Sub

    Private Sub OnSaveSettings(NavigateTo As Object)
        ' Stale errors are cleared before CheckPreSaveValidation validates any field not yet
        ' validated, and IsValid is read after both steps.
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        ' Save if valid, show error summary if not
        If Me.IsValid Then
            ' Storing the returned ID on the record means a later save from this view model keeps
            ' the original creation stamps unless that ID is 0.
            m_VendorBankInfo.ID = SaveBankInfo()
            ' Item1 of the tuple returned when the Banking step is updated decides whether the
            ' vendor navigation panel reloads.
            VendorNavigationManager.Current.ReloadNavPanel = _
                Model.VendorAuthorization.UpdateVendorAuthorizationStep(m_VendorAuthID, _
                Model.VendorAuthorization.SystemVendorAuthorizationSteps.Banking, Nothing).Item1

            ' Not waited on, so the status message and navigation below proceed whether or not the
            ' EBT call has finished.
            UpdateVendorInEBTAsynchronously()
            PostStatusMessage(
                String.Format(StringTable.Vendor.InformationalMessages.BankInfoSaveSuccess, m_Vendor.Name))
            PageIsDirty = False
            EventAggregatorService.EventService.GetEvent(Of Events.VendorServicesNavigateEvent).Publish("VendorAuthorization")
        Else
            ' On failure nothing is saved and the page stays where it is with the error summary
            ' shown.
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

    Private Sub UpdateVendorInEBTAsynchronously()
        ' The whole EBT transmission is skipped when system configuration suppresses sending
        ' banking information.
        If Not Model.SystemConfiguration.Current.SuppressEBTTransmissionOfBankingInformation() Then
            ' The request is built and sent on a thread-pool task that is neither awaited nor
            ' stored.
            System.Threading.Tasks.Task.Factory.StartNew(Sub()
                                                             ' IsDisconnected is the inverse of the proxy's
                                                             ' Online flag read when the task runs, not when the
                                                             ' save began.
                                                             Dim request As New Model.EBTUpdateVendorRequest With {
                                                                .VendorID = m_Vendor.ID,
                                                                .IsDisconnected = Not ProxyService.DisconnectedParameters.Online
                                                             }

                                                             Model.DataServicesFactory.GetVendorDataservice.CreateOrUpdateVendorInEBT(request)

                                                         End Sub)
        End If
    End Sub
    Private Sub OnCancel(NavigateTo As Object)
        ' Navigates back directly; the edits live only in this view model's fields and are never
        ' written to the model record.
        EventAggregatorService.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
    ''' <summary>
    ''' Validates only fields that HasBeenValidated reports as unchecked, so a field the user never
    ''' touched still gets its required-value check before saving.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()

        'This methods checks any validations that should be caught prior to saving or submitting.
        '  
        '  Determine if any properties should have been validated but not have been and validate them
        '  This will eliminate the need to go validate things when a user selects a particular choice radio button.

        If (Not HasBeenValidated("BankName")) Then
            Validate("BankName")
        End If

        If (Not HasBeenValidated("BankAccountNumber")) Then
            Validate("BankAccountNumber")
        End If
        If (Not HasBeenValidated("BankRoutingNumber")) Then
            Validate("BankRoutingNumber")
        End If
    End Sub

    ''' <summary>
    ''' Clears the named field's previous errors before re-checking it; an unknown name falls to
    ''' Case Else and leaves that name with no errors.
    ''' </summary>
    Public Sub Validate(propertyName As String)
        ClearValidationErrors(propertyName)

        Select Case propertyName

            Case "BankName"
                If String.IsNullOrWhiteSpace(m_BankName) Then
                    AddValidationError("BankName", StringTable.Vendor.ValidationErrorMessages.BankNameRequired, MessageType.Erratum)
                    RaisePropertyChanged("BankName")
                End If
            Case "BankAccountNumber"
                If String.IsNullOrWhiteSpace(m_BankAccountNumber) Then
                    AddValidationError("BankAccountNumber", StringTable.Vendor.ValidationErrorMessages.BankAccountNumberRequired, MessageType.Erratum)
                    RaisePropertyChanged("BankAccountNumber")
                End If
            Case "BankRoutingNumber"
                If String.IsNullOrWhiteSpace(m_BankRoutingNumber) Then
                    AddValidationError("BankRoutingNumber", StringTable.Vendor.ValidationErrorMessages.BankRoutingNumberRequired, MessageType.Erratum)
                ElseIf m_BankRoutingNumber.Length < 9 Then
                    AddValidationError("BankRoutingNumber", StringTable.Vendor.ValidationErrorMessages.BankRoutingNumberInvalidLength, MessageType.Erratum)
                End If
                RaisePropertyChanged("BankRoutingNumber")
            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Checks the three fields for blank values only, without the routing length rule, and adds to
    ''' whatever errors already exist; returns True only when ValidationErrors is empty afterwards.
    ''' </summary>
    Public Function Validate() As Boolean

        If String.IsNullOrWhiteSpace(m_BankName) Then
            AddValidationError("BankName", StringTable.Vendor.ValidationErrorMessages.BankNameRequired, MessageType.Erratum)
            RaisePropertyChanged("BankName")
        End If

        If String.IsNullOrWhiteSpace(m_BankAccountNumber) Then
            AddValidationError("BankAccountNumber", StringTable.Vendor.ValidationErrorMessages.BankAccountNumberRequired, MessageType.Erratum)
            RaisePropertyChanged("BankAccountNumber")
        End If

        If String.IsNullOrWhiteSpace(m_BankRoutingNumber) Then
            AddValidationError("BankRoutingNumber", StringTable.Vendor.ValidationErrorMessages.BankRoutingNumberRequired, MessageType.Erratum)

            RaisePropertyChanged("BankRoutingNumber")
        End If


        If ValidationErrors.Count = 0 Then Return True Else Return False

    End Function

    ''' <summary>
    ''' Copies the edited fields into the model record and returns the ID produced by
    ''' InsertOrUpdateVendorBankInfo, which OnSaveSettings stores back on the record.
    ''' </summary>
    Public Function SaveBankInfo() As Integer
        With m_VendorBankInfo
            .BankName = m_BankName
            .BankAccountNumber = m_BankAccountNumber
            .BankRoutingNumber = m_BankRoutingNumber


            ' Creation date and user are set only for a record whose ID is 0, while the
            ' last-modified pair is set on every save.
            If .ID = 0 Then
                .CreatedDate = Model.TormevoDateTime.Now
                .CreatedByAppUserID = Model.AppUser.LoggedInUser.ID
            End If
            .LastModifiedDate = Model.TormevoDateTime.Now
            .LastModifiedByAppUserID = Model.AppUser.LoggedInUser.ID
        End With
        Return m_VendorBankInfo.InsertOrUpdateVendorBankInfo()


    End Function

#End Region

End Class
