' Drives a popup that creates a new inventory product type or edits the one selected on the owning
' CreateAndMaintainInventoryType screen. When editing, the constructor's call to Initialize copies
' the selected row's text flags into boolean fields. The save command validates the form and
' builds a Model.ProductType. For a new type it assigns the next identifier; for an edit that
' changes activation it first asks through the owner's message box, and that answer decides
' whether Save runs. Save writes inside a TransactionScope, posts a status message, refreshes the
' owner and closes the popup, while cancel checks PageIsDirty before discarding changes.
Imports Tormevo.Framework
Imports Tormevo.Framework.Model
Imports Tormevo.Clinic.StringTable
Imports System.Windows
Imports System.Windows.Input
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Tormevo.Model
Imports System.Transactions


Public Class AddOrEditInventoryTypePopup
    Inherits ViewModelBase

#Region "Private Class Members"
    ''' <summary>
    ''' Backing field for ShowPopup; setting it to False closes the popup after a save or a
    ''' confirmed cancel.
    ''' </summary>
    Private m_ShowPopup As Boolean
    Private m_IsActiveVisible As Boolean
    ''' <summary>
    ''' Set once in the constructor and never changed; it picks the insert path, the name-uniqueness
    ''' check and the status message used after saving.
    ''' </summary>
    Private m_IsAddNewType As Boolean
    Private m_TypeName As String
    ''' <summary>
    ''' The existing text identifier, copied from the selected row in edit mode and written back
    ''' unchanged as TypeIdentifier.
    ''' </summary>
    Private m_TypeID As String
    Private m_CreatedBy As String
    Private m_IsSerialized As Boolean
    Private m_IsMaintenanceRequired As Boolean
    Private m_IsReOrderThresholdRequired As Boolean
    Private m_IsSystemDefined As Boolean
    Private m_IsIssueToWicParticipant As Boolean
    Private m_IsActivated As Boolean
    Private m_IsProductExpirable As Boolean
    Private m_Notes As String
    ''' <summary>
    ''' Filled only on the add path of OnSaveCommand, from
    ''' Model.ProductType.GetTheNextAvailableTypeIdentifier.
    ''' </summary>
    Private m_NextAvailableTypeIdentifier As Integer
    ''' <summary>
    ''' The owning screen: it supplies SelectedInventoryType, shows the activation prompts and is
    ''' refreshed after a save.
    ''' </summary>
    Private m_CreateOrMaintainInventoryType As CreateAndMaintainInventoryType
    ''' <summary>
    ''' Built in OnSaveCommand and kept as a field, so that Save can write the same object later
    ''' when it is called from the message box callback.
    ''' </summary>
    Private m_ProductTypeModel As Model.ProductType
    ''' <summary>
    ''' The activation state when the popup loaded; Save and OnSaveCommand compare it with
    ''' m_IsActivated to detect a change. In add mode it stays False.
    ''' </summary>
    Private m_PreviousActivation As Boolean
    Private m_PageIsDirty As Boolean
    ''' <summary>
    ''' ID and DisplayOrder are filled only in edit mode and copied back unchanged when saving.
    ''' </summary>
    Public Property ID As Integer
    Public Property DisplayOrder As Integer
    Private m_IsBreastPump As Boolean
    Private m_IsBreastPumpSupplies As Boolean

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Both fields must be assigned before Initialize runs, because Initialize reads the owner and
    ''' the add/edit flag.
    ''' </summary>
    Public Sub New(ByVal IsAddNewType As Boolean, ByVal CreateOrMaintainInventoryType As CreateAndMaintainInventoryType)
        m_IsAddNewType = IsAddNewType
        m_CreateOrMaintainInventoryType = CreateOrMaintainInventoryType
        Initialize()
    End Sub
#End Region

#Region "Public Properties and Comands"

    ''' <summary>
    ''' Unlike the other editable properties, TypeID raises no change notification and does not mark
    ''' the page dirty.
    ''' </summary>
    Public Property TypeID() As String
        Get
            Return m_TypeID
        End Get
        Set(ByVal value As String)
            m_TypeID = value
        End Set
    End Property
    Public Property CreatedBy() As String
        Get
            Return m_CreatedBy
        End Get
        Set(ByVal value As String)
            m_CreatedBy = value
            RaisePropertyChanged("CreatedBy")
        End Set
    End Property

    Public Property TypeName() As String
        Get
            Return m_TypeName
        End Get
        Set(ByVal value As String)
            ' Old errors for this field are cleared first, so Validate shows only the errors for
            ' the new value. In add mode this also re-runs the name availability query on every
            ' change.
            ClearValidationErrors("TypeName")
            m_TypeName = value
            PageIsDirty = True
            Validate()

        End Set
    End Property

    Public Property IsSerialized() As Boolean
        Get
            Return m_IsSerialized
        End Get
        Set(ByVal value As Boolean)
            m_IsSerialized = value
            PageIsDirty = True
            RaisePropertyChanged("IsSerialized")
        End Set
    End Property

    Public Property IsMaintenanceRequired() As Boolean
        Get
            Return m_IsMaintenanceRequired
        End Get
        Set(ByVal value As Boolean)
            m_IsMaintenanceRequired = value
            PageIsDirty = True
            RaisePropertyChanged("IsMaintenanceRequired")
        End Set
    End Property
    Public Property IsReOrderThresholdRequired() As Boolean
        Get
            Return m_IsReOrderThresholdRequired
        End Get
        Set(ByVal value As Boolean)
            m_IsReOrderThresholdRequired = value
            PageIsDirty = True
            RaisePropertyChanged("IsReOrderThresholdRequired")
        End Set
    End Property

    ''' <summary>
    ''' IsUserDefined is derived from this flag, but no change notification is raised for
    ''' IsUserDefined here.
    ''' </summary>
    Public Property IsSystemDefined() As Boolean
        Get
            Return m_IsSystemDefined
        End Get
        Set(ByVal value As Boolean)
            m_IsSystemDefined = value
            PageIsDirty = True
            RaisePropertyChanged("IsSystemDefined")
        End Set
    End Property
    Public Property IsIssueToWicParticipant() As Boolean
        Get
            Return m_IsIssueToWicParticipant
        End Get
        Set(ByVal value As Boolean)
            m_IsIssueToWicParticipant = value
            PageIsDirty = True
            RaisePropertyChanged("IsIssueToWicParticipant")
        End Set
    End Property

    Public Property IsActivated() As Boolean
        Get
            Return m_IsActivated
        End Get
        Set(ByVal value As Boolean)
            m_IsActivated = value
            PageIsDirty = True
            RaisePropertyChanged("IsActivated")
        End Set
    End Property

    Public Property IsProductExpirable() As Boolean
        Get
            Return m_IsProductExpirable
        End Get
        Set(ByVal value As Boolean)
            m_IsProductExpirable = value
            PageIsDirty = True
            RaisePropertyChanged("IsProductExpirable")
        End Set
    End Property
    Public Property Notes() As String
        Get
            Return m_Notes
        End Get
        Set(ByVal value As String)
            m_Notes = value
            PageIsDirty = True
            RaisePropertyChanged("Notes")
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
    Public Property IsActiveVisible() As Boolean
        Get
            Return m_IsActiveVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsActiveVisible = value
            RaisePropertyChanged("IsActiveVisible")
        End Set
    End Property

    Public ReadOnly Property IsUserDefined() As Boolean
        Get
            Return Not m_IsSystemDefined
        End Get
    End Property

    ''' <summary>
    ''' The two breast pump setters neither mark the page dirty nor raise PropertyChanged, unlike
    ''' the other flag properties.
    ''' </summary>
    Public Property IsBreastPump() As Boolean
        Get
            Return m_IsBreastPump
        End Get
        Set(value As Boolean)
            m_IsBreastPump = value
        End Set
    End Property

    Public Property IsBreastPumpSupplies() As Boolean
        Get
            Return m_IsBreastPumpSupplies
        End Get
        Set(value As Boolean)
            m_IsBreastPumpSupplies = value
        End Set
    End Property

#Region "Command Bindings"
    ''' <summary>
    ''' Each read returns a new RelayCommand bound to OnSaveCommand.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveCommand)
        End Get
    End Property
    ''' <summary>
    ''' Command binding for the popup's cancel button AKA the X out button
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelCommand)
        End Get
    End Property
#End Region

#End Region

#Region "Private Methods & Functions"

    ''' <summary>
    ''' Edit mode converts the row's text columns to booleans with String.Equals, which is an
    ''' ordinal, case-sensitive match against the ProductTypeBoolValue strings; any other text gives
    ''' False. The fields are assigned directly, bypassing the setters, so no validation runs. In
    ''' add mode every flag stays False and the strings stay Nothing.
    ''' </summary>
    Private Sub Initialize()
        Dim InventoryTypesVMObject As InventoryTypesVM = m_CreateOrMaintainInventoryType.SelectedInventoryType
        If m_IsAddNewType = False Then
            Me.ID = InventoryTypesVMObject.ID
            Me.DisplayOrder = InventoryTypesVMObject.DisplayOrder
            m_TypeID = InventoryTypesVMObject.TypeID
            m_TypeName = InventoryTypesVMObject.TypeName
            If InventoryTypesVMObject.IsSystemDefined.Equals(ProductTypeBoolValue.System.StringValue) Then
                m_IsSystemDefined = True
            Else
                m_IsSystemDefined = False
            End If
            ' CreatedBy uses the same system test, so it always holds either the System or the
            ' User string value.
            If InventoryTypesVMObject.IsSystemDefined.Equals(ProductTypeBoolValue.System.StringValue) Then
                m_CreatedBy = ProductTypeBoolValue.System.StringValue
            Else
                m_CreatedBy = ProductTypeBoolValue.User.StringValue
            End If
            If InventoryTypesVMObject.IsActivated.Equals(ProductTypeBoolValue.Active.StringValue) Then
                m_PreviousActivation = True
            Else
                m_PreviousActivation = False
            End If
            ' Starting m_IsActivated equal to the loaded state means no activation prompt appears
            ' unless the user toggles it.
            m_IsActivated = m_PreviousActivation
            If InventoryTypesVMObject.IsProductExpirable.Equals(ProductTypeBoolValue.Yes.StringValue) Then
                m_IsProductExpirable = True
            Else
                m_IsProductExpirable = False
            End If
            If InventoryTypesVMObject.IsSerialized.Equals(ProductTypeBoolValue.Yes.StringValue) Then
                m_IsSerialized = True
            Else
                m_IsSerialized = False
            End If
            If InventoryTypesVMObject.IsMaintenanceRequired.Equals(ProductTypeBoolValue.Yes.StringValue) Then
                m_IsMaintenanceRequired = True
            Else
                m_IsMaintenanceRequired = False
            End If

            If InventoryTypesVMObject.IsReOrderThresholdRequired.Equals(ProductTypeBoolValue.Yes.StringValue) Then
                m_IsReOrderThresholdRequired = True
            Else
                m_IsReOrderThresholdRequired = False
            End If
            If InventoryTypesVMObject.IsIssueToWicParticipant.Equals(ProductTypeBoolValue.Yes.StringValue) Then
                m_IsIssueToWicParticipant = True
            Else
                m_IsIssueToWicParticipant = False
            End If
            If InventoryTypesVMObject.IsBreastPump.Equals(ProductTypeBoolValue.Yes.StringValue) Then
                m_IsBreastPump = True
            Else
                m_IsBreastPump = False
            End If
            If InventoryTypesVMObject.IsBreastPumpSupplies.Equals(ProductTypeBoolValue.Yes.StringValue) Then
                m_IsBreastPumpSupplies = True
            Else
                m_IsBreastPumpSupplies = False
            End If
            m_Notes = InventoryTypesVMObject.Notes
        End If
        ' Reset last, so the popup always opens clean even if base-class initialization marked it
        ' dirty.
        PageIsDirty = False
    End Sub
    ''' <summary>
    ''' The command parameter is ignored. All errors are cleared before a full Validate, so only the
    ''' current state is reported.
    ''' </summary>
    Private Sub OnSaveCommand(ByVal NavigateTo As Object)
        ClearAllValidationErrors()
        Validate()
        If Me.IsValid Then
            m_ProductTypeModel = New Model.ProductType
            With m_ProductTypeModel
                .Name = m_TypeName
                .IsSystem = m_IsSystemDefined
                .IsSerialized = m_IsSerialized
                .IsMaintenanceRequired = m_IsMaintenanceRequired
                .IsReorderThresholdRequired = m_IsReOrderThresholdRequired
                .IsIssueToWicParticipant = m_IsIssueToWicParticipant
                .IsActive = m_IsActivated
                .CanExpire = m_IsProductExpirable
                .IsBreastPump = m_IsBreastPump
                .IsBreastPumpSupplies = m_IsBreastPumpSupplies
                .Notes = m_Notes
                ' A new type is always saved active and user-defined, whatever the checkboxes say.
                ' An identifier of 0 maps to 1. Otherwise, for example, 7 gives DisplayOrder 7 and
                ' TypeIdentifier "7".
                If m_IsAddNewType Then
                    m_NextAvailableTypeIdentifier = Model.ProductType.GetTheNextAvailableTypeIdentifier
                    .IsActive = True
                    .IsSystem = False
                    If m_NextAvailableTypeIdentifier = 0 Then
                        .DisplayOrder = 1
                        .TypeIdentifier = "1"
                    Else
                        .DisplayOrder = m_NextAvailableTypeIdentifier
                        .TypeIdentifier = m_NextAvailableTypeIdentifier.ToString
                    End If
                    Save()
                Else
                    .ID = Me.ID
                    .DisplayOrder = Me.DisplayOrder
                    .TypeIdentifier = m_TypeID

                    ' When activation changed, Save is deferred to OnMessageBoxOkcancel.
                    ' PageIsDirty is still cleared below, and a No answer sets it back.
                    If m_PreviousActivation = True AndAlso m_IsActivated = False Then
                        m_CreateOrMaintainInventoryType.ShowMessageBox(StringTable.ProductType.ValidationErrorMessages.TypeDeactivation, "Deactivation", MessageBoxButton.YesNo, MessageBoxImage.Question, Nothing, AddressOf OnMessageBoxOkcancel, False, False)
                    ElseIf m_PreviousActivation = False AndAlso m_IsActivated = True Then
                        m_CreateOrMaintainInventoryType.ShowMessageBox(StringTable.ProductType.ValidationErrorMessages.TypeActivation, "Activation", MessageBoxButton.YesNo, MessageBoxImage.Question, Nothing, AddressOf OnMessageBoxOkcancel, False, False)
                    Else
                        Save()
                    End If
                End If
            End With
            PageIsDirty = False
        Else
            ' On failure the error summary is shown and the page stays dirty. RaisePropertyChanged
            ' is called without a name, so bound properties refresh.
            IsValidationErrorSummaryVisible = True
            PageIsDirty = True
            RaisePropertyChanged()
        End If
    End Sub
    ''' <summary>
    ''' Complete is called only after the insert, the status message, the owner refresh and the
    ''' popup close. Any exception is rethrown and the scope is disposed without completing, so the
    ''' transaction is not committed. The refresh runs inside the ambient transaction.
    ''' </summary>
    Private Sub Save()
        Try
            Using scope As New TransactionScope
                Model.ProductType.InsertOrUpdateProductType(m_ProductTypeModel)

                If m_IsAddNewType Then
                    PostStatusMessage(StringTable.ProductType.InformationalMessages.CreateNewProductType)
                Else
                    ' The status message choice repeats OnSaveCommand's activation test, so it
                    ' matches the prompt the user answered.
                    If m_PreviousActivation = True AndAlso m_IsActivated = False Then
                        PostStatusMessage(StringTable.ProductType.InformationalMessages.DeactivationSuccess)
                    ElseIf m_PreviousActivation = False AndAlso m_IsActivated = True Then
                        PostStatusMessage(StringTable.ProductType.InformationalMessages.ActivationSuccess)
                    Else
                        PostStatusMessage(StringTable.ProductType.InformationalMessages.EditProductType)
                    End If
                End If
                'Refresh the main page after updating
                m_CreateOrMaintainInventoryType.Refresh()
                PageIsDirty = False
                ShowPopup = False
                RaisePropertyChanged("ShowPopup")
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Callback for the activation prompt. Yes performs the pending save. Any other answer leaves
    ''' the popup open and marked dirty, so a later cancel still asks for confirmation.
    ''' </summary>
    Private Sub OnMessageBoxOkcancel(ByVal Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            Save()
        Else
            PageIsDirty = True
        End If
    End Sub
    ''' <summary>
    ''' When nothing changed the popup closes at once; otherwise the user must confirm in
    ''' CancelConfirmation.
    ''' </summary>
    Private Sub OnCancelCommand(ByVal value As Object)
        'check to see if any data has changed & warn the user before navigating away
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf CancelConfirmation, False)
        Else
            ShowPopup = False
        End If
    End Sub
    ''' <summary>
    ''' No discards the changes and closes. Yes goes through OnSaveCommand, which revalidates, so an
    ''' invalid form keeps the popup open. Cancel, the third button, does nothing and leaves the
    ''' popup as it is.
    ''' </summary>
    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnSaveCommand(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Errors are added, never cleared, here, so callers clear them first. The two checks run
    ''' independently, so in add mode an empty name still goes to the availability query. Edit mode
    ''' performs no uniqueness check.
    ''' </summary>
    Private Sub Validate()
        If String.IsNullOrEmpty(m_TypeName) Then
            AddValidationError("TypeName", StringTable.ProductType.ValidationErrorMessages.TypeName, MessageType.Erratum)
        End If
        If m_IsAddNewType = True Then
            Dim ProductNameResult As Boolean
            ProductNameResult = Model.ProductType.IsProductNameAvailable(m_TypeName)
            If ProductNameResult = False Then
                AddValidationError("TypeName", StringTable.ProductType.ValidationErrorMessages.TypeNameAvailability, MessageType.Erratum)
            End If
        End If
    End Sub
#End Region

End Class

''' <summary>
''' Communication View Model
''' </summary>
Public Class Communication
    Inherits ViewModelBase

End Class
