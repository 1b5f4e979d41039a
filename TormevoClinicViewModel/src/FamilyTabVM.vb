' Holds two view models for a clinic screen. FamilyTelephoneVM wraps one Phone model: each
' property setter writes straight through to the model, sets PageIsDirty when the value actually
' differs, and raises PropertyChanged. It also raises OnDuplicateNumber and OnVisibleIsSMS so an
' owner can check for duplicates or adjust SMS controls, and that owner reports back through
' SetNumber. PopupBase drives a popup's visibility through ShowPopup and offers cached close and
' cancel commands. Cancelling with unsaved changes asks the user first, and both close paths reset
' validation, dirty state and loading spinners before raising their event.
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel.Utility
Imports Tormevo.Clinic.ViewModel.Messages.Appointment
Imports Tormevo.Clinic.ViewModel.Messages.Patient

Public Class FamilyTelephoneVM
    Inherits ViewModelBase

#Region " Constructor "

    ''' <summary>
    ''' New Phone Constructor
    ''' </summary>
    Public Sub New()
        'setup default phone number type
        m_phone = New Phone()
        ' The model type is set before the Type property below, so the Type setter's ID comparison
        ' reads a real current type instead of the zero used for Nothing.
        m_phone.Type = Tormevo.Model.Configuration.Current.PhoneTypes(0)
        Type = ConfigurationVM.PhoneTypes(0)

        ' always keep the cellcarrier field disabled initially for a new patient empty phone number
        IsSMSEnabled = False

        ListenforErrorChanges = True
    End Sub

    ''' <summary>
    ''' Populate Constructor
    ''' </summary>
    Public Sub New(ByVal Phone As Phone)
        ' Assigning through the property raises PropertyChanged for "Phone"; the fields below are
        ' filled directly, so PageIsDirty is not set while loading.
        Me.Phone = Phone

        'IsSMS is nullable, sometimes we import a XML that has a Null value for IsSMS flag which is not acceptable. 
        If Me.Phone.IsSMS.HasValue Then
            ' When the imported flag is Nothing, m_IsSMS stays False, and the first read of IsSMS
            ' writes False back into the model.
            IsSMS = Me.Phone.IsSMS.Value
        End If

        'Cell Phone Carrier
        m_CellPhoneCarrier = New Lookup.CellPhoneCarrier(m_phone.CellPhoneCarrier)

        ListenforErrorChanges = True
    End Sub

#End Region

#Region " Events "
    Public Event OnDuplicateNumber(ByVal PhoneNumberVM As FamilyTelephoneVM)
    Public Event OnVisibleIsSMS(ByVal PhoneNumberVM As FamilyTelephoneVM)
#End Region

#Region " Properties "


    ''' <summary>
    ''' Backing model shared by every property in this class; the properties read and write its
    ''' fields directly.
    ''' </summary>
    Private m_phone As Tormevo.Model.Phone

    Public Property Phone() As Tormevo.Model.Phone
        Get
            Return m_phone
        End Get
        Set(ByVal value As Tormevo.Model.Phone)
            m_phone = value
            RaisePropertyChanged("Phone")
        End Set
    End Property

    Public Overridable Property Number() As String
        Get
            Return m_phone.Number
        End Get
        Set(value As String)

            ' The raw input is compared with the stored number, which has already been cleaned.
            ' Typing "555-1234" over a stored "5551234" therefore marks the page dirty even though
            ' the saved digits come out the same.
            If m_phone.Number <> value Then
                PageIsDirty = True
            End If

            ' Separator tokens handed to Remove; the result is trimmed before it is stored on the
            ' model.
            Dim val As String() = {"-", " ", "(", ")", ".", "x", "ex", ",", "/"}
            Dim num = value.Remove(val).Trim()
            m_phone.Number = num

            'clear the error just in case
            ClearValidationErrors("Phone")

            ' Raised on every set, even when nothing changed, so a listener can rerun its
            ' duplicate check and answer through SetNumber.
            RaiseEvent OnDuplicateNumber(Me)
            RaisePropertyChanged("Phone", "Number")
        End Set
    End Property

    Private m_IsSMS As Boolean

    ''' <summary>
    ''' The getter rewrites the model's nullable flag from m_IsSMS on every read, so after any read
    ''' the model never holds Nothing.
    ''' </summary>
    Public Property IsSMS() As Boolean
        Get
            'there  is a glitch in the generated dataobject, a nullable database column must be translated as a not nullable
            If Not m_IsSMS Then
                m_phone.IsSMS = New Boolean?(False)
            Else
                m_phone.IsSMS = New Boolean?(True)
            End If

            Return m_phone.IsSMS.Value
        End Get
        Set(ByVal value As Boolean)

            m_IsSMS = value

            ' If the model flag is still Nothing, this nullable comparison yields Nothing, which
            ' If treats as False, so the page is not marked dirty.
            If m_phone.IsSMS <> m_IsSMS Then
                PageIsDirty = True
            End If

            m_phone.IsSMS = New Boolean?(m_IsSMS)

            RaisePropertyChanged("Phone", "IsSMS")
        End Set
    End Property

    Private m_CellPhoneCarrier As Lookup.CellPhoneCarrier

    Public Property CellPhoneCarrier() As Lookup.CellPhoneCarrier
        Get
            Return m_CellPhoneCarrier
        End Get
        Set(ByVal value As Lookup.CellPhoneCarrier)

            ' A missing carrier on either side counts as ID 0. Clearing an already empty carrier
            ' compares 0 with 0 and leaves PageIsDirty untouched.
            If (If(m_phone.CellPhoneCarrier Is Nothing, 0, m_phone.CellPhoneCarrier.ID) <> If(value Is Nothing, 0, value.CellPhoneCarrierModel.ID)) Then
                PageIsDirty = True
            End If
            m_CellPhoneCarrier = value

            If (m_CellPhoneCarrier Is Nothing) Then
                m_phone.CellPhoneCarrier = Nothing
            Else
                m_phone.CellPhoneCarrier = m_CellPhoneCarrier.CellPhoneCarrierModel
            End If
            RaisePropertyChanged("Phone", "CellPhoneCarrier")
        End Set
    End Property

    ''' <summary>
    ''' Built lazily by the getter from the model's type when nothing has been assigned, as happens
    ''' after the populate constructor.
    ''' </summary>
    Private m_Type As Lookup.PhoneType

    Public Property Type() As Lookup.PhoneType
        Get
            If (m_Type Is Nothing) Then

                m_Type = New Lookup.PhoneType(m_phone.Type)
            End If

            Return m_Type
        End Get
        Set(ByVal value As Lookup.PhoneType)
            ' Uses the same rule as the carrier: Nothing on either side is compared as ID 0.
            If (If(m_phone.Type Is Nothing, 0, m_phone.Type.ID) <> If(value Is Nothing, 0, value.PhoneTypeModel.ID)) Then
                PageIsDirty = True
            End If
            m_Type = value
            m_phone.Type = If(m_Type Is Nothing, Nothing, m_Type.PhoneTypeModel)

            ' Raised on every type change so listeners can decide whether the SMS option applies
            ' to the new type.
            RaiseEvent OnVisibleIsSMS(Me)
            RaisePropertyChanged("Phone", "Type")
        End Set
    End Property

    Public Overridable Property IsDoNotCall() As Boolean
        Get
            Return m_phone.IsDoNotCall
        End Get
        Set(ByVal value As Boolean)
            If (m_phone.IsDoNotCall <> value) Then
                PageIsDirty = True
            End If
            m_phone.IsDoNotCall = value
            RaisePropertyChanged("Phone", "IsDoNotCall")
        End Set
    End Property

    Public Overridable Property IsAutoDial() As Boolean
        Get
            Return m_phone.IsAutoDial
        End Get
        Set(ByVal value As Boolean)
            If (m_phone.IsAutoDial <> value) Then
                PageIsDirty = True
            End If
            m_phone.IsAutoDial = value
            RaisePropertyChanged("Phone", "IsAutoDial")
        End Set
    End Property

    Public Overridable Property IsPrimary() As Boolean
        Get
            Return m_phone.IsPrimary
        End Get
        Set(ByVal value As Boolean)
            If (m_phone.IsPrimary <> value) Then
                PageIsDirty = True
            End If
            m_phone.IsPrimary = value
            RaisePropertyChanged("Phone", "IsPrimary")
        End Set
    End Property

    ''' <summary>
    ''' Starts True; nothing in this class changes it, so any change comes from outside.
    ''' </summary>
    Private m_IsReadOnlyNoContact As Boolean = True

    Public Property IsReadOnlyNoContact() As Boolean
        Get
            Return m_IsReadOnlyNoContact
        End Get
        Set(ByVal value As Boolean)
            m_IsReadOnlyNoContact = value
            RaisePropertyChanged("IsReadOnlyNoContact")
        End Set
    End Property

    ''' <summary>
    ''' Starts True for populated phones; the new-phone constructor turns it off.
    ''' </summary>
    Private m_IsSMSEnabled As Boolean = True

    Public Property IsSMSEnabled() As Boolean
        Get
            Return m_IsSMSEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsSMSEnabled = value
            RaisePropertyChanged("IsSMSEnabled")
        End Set
    End Property


#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Set Invalid Phone Number Validation error
    ''' </summary>
    Public Sub SetNumber(ByVal Value As Boolean)

        ' Any earlier duplicate message is removed first, so a False argument simply clears the
        ' error.
        ClearValidationErrors("Number")
        If Value Then
            ' The message is formatted with the number as currently stored, after separators have
            ' been processed.
            AddValidationError("Number", String.Format(StringTable.ValidationErrorMessages.PhoneNumber.DuplicatePhonenumber, Me.Number), MessageType.Erratum)
        End If

        RaisePropertyChanged("Number")
    End Sub

    Public Sub SetCarrier()
        ' Only re-notifies bindings; the stored carrier is unchanged.
        RaisePropertyChanged("CellPhoneCarrier")
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Because the ElseIf chain stops at the first failing check, at most one message is added, for
    ''' example Required for an empty number. The result is True only when no message was produced.
    ''' Earlier "Number" errors are not cleared here.
    ''' </summary>
    Public Function ValidateBeforeCommit() As Boolean

        Dim ErrorMessage As String = String.Empty

        If String.IsNullOrEmpty(Number) Then
            ErrorMessage = ErrorMessage & StringTable.ValidationErrorMessages.PhoneNumber.Required
        ElseIf (Not Formatting.US.ValidatePhoneNumberFormat(Number)) Then
            ErrorMessage = ErrorMessage & StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat
        ElseIf (Not Formatting.US.ValidateAreaCodeFormat(Number)) Then
            ErrorMessage = ErrorMessage & StringTable.ValidationErrorMessages.PhoneNumber.InvalidAreaCode
        End If

        'Set Validation Error Message(s)
        If (Not String.IsNullOrEmpty(ErrorMessage)) Then
            AddValidationError("Number", ErrorMessage, MessageType.Erratum)
        End If

        Return String.IsNullOrEmpty(ErrorMessage)
    End Function

#End Region

End Class

''' <summary>
''' Base for popup view models; derived classes override the close and cancel hooks to add their own
''' work.
''' </summary>
Public Class PopupBase
    Inherits ViewModelBase

#Region " Events "
    Public Event PopupClosed(ByVal value As Object)
    Public Event PopupCancelled()
#End Region

#Region " Properties "
    Private m_ControlHeight As String
    Private m_ControlWidth As String
    Private m_ShowPopup As Boolean
    Private m_BPCloseCommand As ICommand
    Private m_BPCancelCommand As ICommand
    Private m_ShowHelpButton As Boolean

    Public Overridable Property ControlHeight() As String
        Get
            Return m_ControlHeight
        End Get
        Set(ByVal value As String)
            m_ControlHeight = value
            RaisePropertyChanged("ControlHeight")
        End Set
    End Property

    Public Overridable Property ControlWidth() As String
        Get
            Return m_ControlWidth
        End Get
        Set(ByVal value As String)
            m_ControlWidth = value
            RaisePropertyChanged("ControlWidth")
        End Set
    End Property

    Public Overridable Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            ' Setting the same value does nothing and raises no notification.
            If m_ShowPopup = value Then Return
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Overridable ReadOnly Property BPCloseCommand() As ICommand
        Get
            ' The command is created on first access and reused afterwards, so bindings always
            ' receive the same instance.
            If (m_BPCloseCommand Is Nothing) Then
                Dim viewAction As New Action(Of Object)(AddressOf Me.OnClosePopup)
                m_BPCloseCommand = New RelayCommand(viewAction)

            End If
            Return m_BPCloseCommand
        End Get
    End Property

    Public Overridable ReadOnly Property BPCancelCommand() As ICommand
        Get
            If (m_BPCancelCommand Is Nothing) Then
                Dim viewAction As New Action(Of Object)(AddressOf Me.OnCancelPopup)
                m_BPCancelCommand = New RelayCommand(viewAction)

            End If
            Return m_BPCancelCommand
        End Get
    End Property

    ''' <summary>
    ''' Shares m_ShowHelpButton with IsHelpButtonVisible; a change through either property notifies
    ''' both names.
    ''' </summary>
    Public Property ShowHelpButton() As Boolean
        Get
            Return m_ShowHelpButton
        End Get
        Set(ByVal value As Boolean)
            If (m_ShowHelpButton = value) Then Return
            m_ShowHelpButton = value
            RaisePropertyChanged("ShowHelpButton", "IsHelpButtonVisible")
        End Set
    End Property

    Public Property IsHelpButtonVisible As Boolean
        Get
            Return m_ShowHelpButton
        End Get
        Set(value As Boolean)
            If (m_ShowHelpButton = value) Then Return
            m_ShowHelpButton = value
            RaisePropertyChanged("ShowHelpButton", "IsHelpButtonVisible")
        End Set
    End Property

#End Region

#Region " Constructor "
    Public Sub New()
    End Sub
#End Region

#Region " Private Methods "
    Protected Overridable Sub OnClosePopup(Optional ByVal value As Object = Nothing)
        ' The guard stops a second close from raising PopupClosed again once the popup is hidden.
        If Not ShowPopup Then Return

        ClearAllValidationErrors()
        PageIsDirty = False

        'This function will clear the loading screen
        HideLoadingIndicators()

        ' Hidden only after errors, dirty state and spinners are reset, and PopupClosed then
        ' carries the command parameter to listeners.
        ShowPopup = False
        RaiseEvent PopupClosed(value)

    End Sub
    Protected Sub OnCancelPopup(Optional ByVal value As Object = Nothing)

        ' Only a visible popup with unsaved changes prompts the user; every other case cancels at
        ' once.
        If (ShowPopup AndAlso PageIsDirty) Then
            NavigationManager.CurrentViewModel.ShowMessageBox(StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayMessage, StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayMessageTitle,
                              MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnAskToSaveChangesCallBack, False)
        Else
            OnConfirmedCancelPopup()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors OnClosePopup but raises PopupCancelled, which carries no value.
    ''' </summary>
    Protected Overridable Sub OnConfirmedCancelPopup()
        If Not ShowPopup Then Return
        ClearAllValidationErrors()
        PageIsDirty = False

        'This function will clear the loading screen
        HideLoadingIndicators()

        ShowPopup = False
        RaiseEvent PopupCancelled()

    End Sub

    Protected Sub OnAskToSaveChangesCallBack(ByVal e As MessageBoxButtonPressedEventArgs)
        ' Yes takes the close path and raises PopupClosed with Nothing, and No discards the
        ' changes. Cancel matches neither case, so the popup stays open and dirty.
        Select Case e.Result
            Case MessageBoxResult.Yes
                OnClosePopup()
            Case MessageBoxResult.No
                OnConfirmedCancelPopup()
        End Select
    End Sub

#End Region

#Region "Public Methods"
    Public Overridable Sub ShowLoadingIndicators()

        ' Don't show the spinner if the background page is already showing the spinner.
        If Not (NavigationManager.CurrentViewModel.IsPageLoading = True) AndAlso ShowPopup = False Then
            NavigationManager.CurrentViewModel.IsPageLoading = True
        End If
        ' While the popup is shown, only the popup's own indicator is used. With ShowPopup True
        ' the page indicator is left alone.
        If Not Me.IsPageLoading AndAlso ShowPopup Then
            IsPageLoading = True
        End If
    End Sub

    Public Overridable Sub HideLoadingIndicators()
        ' Both indicators are cleared whatever the popup state, so one call undoes either branch
        ' of ShowLoadingIndicators.
        If NavigationManager.CurrentViewModel.IsPageLoading = True Then
            NavigationManager.CurrentViewModel.IsPageLoading = False
        End If
        If IsPageLoading Then
            IsPageLoading = False
        End If
    End Sub
#End Region

End Class
