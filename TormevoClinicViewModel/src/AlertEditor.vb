' Backs a popup for creating or editing one vendor alert, with a title, text, active or inactive
' status, dismissed flag and start and end dates. One constructor loads an existing Alert's
' VendorAlert into the properties, and the other starts a blank alert for a vendor with today as
' its start date. Property setters mark the page dirty and run per-field validation. Save trims
' the text, runs CheckPreSaveValidation and, only if IsValid, copies the properties into an
' AlertVendor, calls Save or Update on it, raises AlertSaved and closes the popup. Cancel asks for
' confirmation while the page is dirty and not read-only, and Yes routes to Save.
Imports Tormevo.Model

Public Class AlertEditor
    Inherits ViewModelBase
#Region "Variables"
    Private m_IsAlertTypeEnabled As Boolean
    Private m_IsStartDateEnabled As Boolean
    Private m_IsAlertTextEnabled As Boolean
    Private m_IsDismissed As Boolean
    Private m_SelectedStatusIndex As Integer
    Private m_IsIndividualAlert As Boolean
    Private m_IsVendorAlert As Boolean
    Private m_ShowPopup As Boolean
    Private m_AlertTemplates As List(Of Model.Lookup.AlertTemplate)
    Private m_AlertTitle As String
    Private m_AlertText As String
    Private m_StartDate As Date?
    Private m_EndDate As Date?
    Private m_SelectedAlertTemplate As Model.Lookup.AlertTemplate
    Private m_SelectedAlertTemplateIndex As Integer
    Private m_IsDismissVisible As Boolean
    ''' <summary>
    ''' Set to True by the edit constructor when the logged-in user's ID differs from the alert's
    ''' CreatedByAppUserID.
    ''' </summary>
    Private _IsReadOnlyTest As Boolean = False
#End Region

#Region "Events"
    ''' <summary>
    ''' Event fired after a successful save completes
    ''' </summary>
    Public Event AlertSaved(value As AlertVendor)

#End Region

#Region " Public Properties "
    Public Property IsValidationOn As Boolean

    ''' <summary>
    ''' Chooses between AlertVendor.Save and Update in Save, and decides whether StartDate is
    ''' validated.
    ''' </summary>
    Public Property IsNewAlert As Boolean

    ''' <summary>
    ''' In edit mode this holds the loaded alert's VendorAlert, which is updated in place; otherwise
    ''' Save creates it on the first valid save.
    ''' </summary>
    Public Property AlertVendortobeSaved As AlertVendor
    Private m_IsEnableAll As Boolean
    Public Property VendorId As Integer
    ''' <summary>
    ''' Set, with AlertTitleInitialLength, by PopulateAlertText to the trimmed lengths of the
    ''' template's text and title.
    ''' </summary>
    Public Property AlertTextInitialLength As Integer

    Public Property IsAlertTextChanged As Boolean

    Public Property AlertTitleInitialLength As Integer

    Public Property IsAlertTitleChanged As Boolean


    ''' <summary>
    ''' Acts as a master switch: the setter re-raises the dependent enable properties so bindings
    ''' re-read them, and the IsStartDateEnabled getter returns False while this is off.
    ''' </summary>
    Public Property IsEnableAll As Boolean
        Get
            Return m_IsEnableAll
        End Get
        Set(value As Boolean)
            m_IsEnableAll = value
            RaisePropertyChanged("IsEnableAll", "IsStateDefined", "IsAlertTypeEnabled", "IsStartDateEnabled", "IsAlertTitleEnabled", "IsAlertTextEnabled", "IsAlertTemplateDropdownEnabled")

        End Set
    End Property
    Public Property IsStartDateEnabled As Boolean
        Get
            If (Not IsEnableAll) Then
                Return False
            End If
            Return m_IsStartDateEnabled
        End Get
        Set(value As Boolean)
            m_IsStartDateEnabled = value
            RaisePropertyChanged("IsStartDateEnabled")
        End Set
    End Property
    ''' <summary>
    ''' Marks the page dirty only on a real change, although the constructors' assignments can still
    ''' do so; OnPageLoad clears the flag afterwards.
    ''' </summary>
    Public Property IsDismissed As Boolean
        Get
            Return m_IsDismissed
        End Get
        Set(value As Boolean)
            If m_IsDismissed <> value Then
                PageIsDirty = True
            End If
            m_IsDismissed = value
            RaisePropertyChanged("IsDismissed")
        End Set
    End Property
    ''' <summary>
    ''' Save maps index 0 to an active alert and any other index to an inactive one.
    ''' </summary>
    Public Property SelectedStatusIndex As Integer
        Get
            Return m_SelectedStatusIndex
        End Get
        Set(value As Integer)
            If m_SelectedStatusIndex <> value Then
                PageIsDirty = True
            End If
            m_SelectedStatusIndex = value
            RaisePropertyChanged("SelectedStatusIndex")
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
    Public Property AlertTitle As String
        Get
            Return m_AlertTitle
        End Get
        Set(value As String)
            If m_AlertTitle <> value Then
                PageIsDirty = True
            End If
            m_AlertTitle = value
            ' Validates on every assignment, including those made by the edit constructor and by
            ' PopulateAlertText.
            Validate("AlertTitle")
            RaisePropertyChanged("AlertTitle")
            PageIsDirty = True
        End Set
    End Property
    Public Property AlertText As String
        Get
            Return m_AlertText
        End Get
        Set(value As String)
            If m_AlertText <> value Then
                PageIsDirty = True
            End If
            m_AlertText = value
            RaisePropertyChanged("AlertText")
        End Set
    End Property


    Public Property StartDate As Date?
        Get
            Return m_StartDate
        End Get
        Set(value As Date?)
            m_StartDate = value
            PageIsDirty = True
            ' Only new alerts are validated here, so an existing alert loaded with a start date
            ' before today does not get the start-date error.
            If IsNewAlert Then
                Validate("StartDate")
            End If


            RaisePropertyChanged("StartDate")
        End Set
    End Property


    Public Property EndDate As Date?
        Get
            Return m_EndDate
        End Get
        Set(value As Date?)
            ' Assigning Nothing is ignored: the previous end date stays, the page is not marked
            ' dirty and no validation runs.
            If Not value Is Nothing Then
                m_EndDate = value
                PageIsDirty = True
                Validate("EndDate")
                RaisePropertyChanged("EndDate")
            End If


        End Set
    End Property

    Public Property IsDismissVisible As Boolean
        Get
            Return m_IsDismissVisible
        End Get
        Set(value As Boolean)
            m_IsDismissVisible = value
            RaisePropertyChanged("IsDismissVisible")
        End Set
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Constructor used for editing
    ''' </summary>
    ''' <param name="alert"></param>
    Public Sub New(ByVal alert As Alert)
        ' The alert becomes read-only when its vendor alert was created by a different user than
        ' the one logged in.
        If alert.VendorAlert IsNot Nothing AndAlso Not AppUser.LoggedInUser.ID = alert.VendorAlert.CreatedByAppUserID Then
            _IsReadOnlyTest = True
        End If
        AlertVendortobeSaved = alert.VendorAlert
        If alert.VendorAlert IsNot Nothing Then VendorId = alert.VendorAlert.VendorID
        IsNewAlert = False


        ' Without a VendorAlert, every field keeps its default and IsEnableAll stays False, so
        ' IsStartDateEnabled reads False.
        If Not alert.VendorAlert Is Nothing Then
            IsEnableAll = True

            AlertTitle = alert.VendorAlert.Title
            AlertText = alert.VendorAlert.Text
            IsStartDateEnabled = True


            ' Encodes the alert's IsActive flag as the status index that Save decodes: True gives
            ' 0 and False gives 1.
            If alert.VendorAlert.IsActive Then
                SelectedStatusIndex = 0
            Else
                SelectedStatusIndex = 1
            End If
            IsDismissed = alert.VendorAlert.IsDismissed
            ' StartDate is loaded before EndDate, so EndDate's validation compares against the
            ' loaded start date and not against Nothing.
            StartDate = alert.VendorAlert.StartDate
            EndDate = alert.VendorAlert.EndDate

        End If
        MessageBoxVM = New MessageBoxVM
        m_IsDismissVisible = True
    End Sub


    ''' <summary>
    ''' Constructor used for adding a new alert
    ''' </summary>
    ''' <param name="VendorId"></param>
    Public Sub New(ByVal VendorId As Integer, IsDismiss As Boolean)
        IsEnableAll = True
        Me.VendorId = VendorId
        IsNewAlert = True
        ' IsNewAlert is already True here, so this assignment validates; today passes the check
        ' because Validate compares only the date parts.
        StartDate = TormevoDate.Today


        IsStartDateEnabled = True
        m_IsAlertTypeEnabled = True

        ' The caller decides whether a new alert shows the Dismiss option; in edit mode it is
        ' always visible.
        m_IsDismissVisible = IsDismiss
        MessageBoxVM = New MessageBoxVM
    End Sub

#End Region

#Region "Commands"

    Private Sub Cancel(ByVal value As Object)
        ' If the page is dirty and it is not in read only mode
        ' Show a dialog to ask the user if they want to save.
        ' If the page is not dirty or it is in read only mode, there is no need to ask the user if they want to save
        ' because nothing can be saved anyway.
        If PageIsDirty AndAlso PageIsReadOnly = False Then

            ' The user's answer goes to CancelConfirmation; choosing Cancel matches neither branch
            ' there, so the popup stays open with its edits.
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf CancelConfirmation, False)
        Else
            ' Act like the user selected No in the popup
            CancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    ' Handle the users answer to the cancel request popup
    Private Sub CancelConfirmation(e As MessageBoxButtonPressedEventArgs)
        ' No discards the edits: errors are cleared, the dirty flag is reset and the popup closes
        ' without saving.
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            ' Yes saves; if validation fails, Save leaves the popup open with the errors shown.
            Save(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Copies a template's text and title through the setters, so the page is marked dirty and the
    ''' title is validated.
    ''' </summary>
    Private Sub PopulateAlertText(ByVal alertTemplate As Model.Lookup.AlertTemplate)
        If Not alertTemplate Is Nothing Then
            AlertText = alertTemplate.Text
            AlertTitle = alertTemplate.Title
            AlertTextInitialLength = AlertText.Trim.Length
            AlertTitleInitialLength = AlertTitle.Trim.Length
        End If
    End Sub


    ''' <summary>
    ''' Validate any controls where data has been entered
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()

        ' StartDate is checked only for new alerts, matching the rule in its setter.
        If Not HasBeenValidated("AlertTitle") Then Validate("AlertTitle")
        If Not HasBeenValidated("AlertText") Then Validate("AlertText")
        If IsNewAlert = True Then
            If Not HasBeenValidated("StartDate") Then Validate("StartDate")
        End If

        If Not HasBeenValidated("EndDate") Then Validate("EndDate")
    End Sub

    ''' <summary>
    ''' General pre-save validation 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Validate(ByVal propertyName As String)

        Select Case propertyName

            Case "AlertTitle"
                ClearValidationErrors("AlertTitle")

                ' A Nothing or empty title is an error; for example, a title of 51 characters gets
                ' the max-length error and one of 50 passes.
                If String.IsNullOrEmpty(AlertTitle) Then
                    AddValidationError("AlertTitle", StringTable.Vendor.Alerts.ErrorMessages.EmptyAlertTitle, MessageType.Erratum)
                ElseIf AlertTitle.Length > 50 Then
                    AddValidationError("AlertTitle", StringTable.Vendor.Alerts.ErrorMessages.TitleMaxlength, MessageType.Erratum)

                End If

                RaisePropertyChanged("AlertTitle")


            Case "StartDate"
                ClearValidationErrors("StartDate")

                If StartDate IsNot Nothing Then
                    ' The start date must lie between 1 January 1753 and 31 December 9999, and it
                    ' must not be before today; for example, yesterday's date gets the second
                    ' error.
                    If StartDate < New DateTime(1753, 1, 1) OrElse StartDate > New DateTime(9999, 12, 31) Then
                        AddValidationError("StartDate", StringTable.Vendor.Alerts.ErrorMessages.ValidAlertStartDate, MessageType.Erratum)
                    ElseIf StartDate.Value.Date < TormevoDate.Today.Date Then
                        AddValidationError("StartDate", StringTable.Vendor.Alerts.ErrorMessages.AlertStartDategreaterthantoday, MessageType.Erratum)
                    End If
                Else
                    AddValidationError("StartDate", StringTable.Vendor.Alerts.ErrorMessages.EmptyStartDate, MessageType.Erratum)
                End If

            Case "EndDate"
                ClearValidationErrors("EndDate")
                If EndDate IsNot Nothing Then
                    ' A lifted comparison: when StartDate is Nothing the result is Nothing, which
                    ' If treats as False, so no error is added. With a start on the 10th, an end
                    ' on the 9th fails and an end on the 10th passes.
                    If EndDate < StartDate Then
                        AddValidationError("EndDate", StringTable.Vendor.Alerts.ErrorMessages.ValidAlertEndDateLessThanStartDate, MessageType.Erratum)
                    End If
                End If

        End Select

        RaisePropertyChanged("propertyName")

    End Sub

    ''' <summary>
    ''' Saves the current data for the alert
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub Save(ByVal value As Object)
        ' Trim the blank spaces in front and the back of the alerts title and the alerts text
        m_AlertTitle = Trim(m_AlertTitle)
        m_AlertText = Trim(m_AlertText)
        CheckPreSaveValidation()

        If Me.IsValid Then

            If AlertVendortobeSaved Is Nothing Then
                AlertVendortobeSaved = New AlertVendor
            End If

            ' Reading Value assumes a start date is present.
            AlertVendortobeSaved.StartDate = Me.StartDate.Value
            ' An unset end date leaves whatever end date the loaded alert already had.
            If Me.EndDate.HasValue = True Then
                AlertVendortobeSaved.EndDate = Me.EndDate
            End If
            AlertVendortobeSaved.Title = AlertTitle


            AlertVendortobeSaved.Text = AlertText

            If SelectedStatusIndex = 0 Then
                AlertVendortobeSaved.IsActive = True
            Else
                AlertVendortobeSaved.IsActive = False

            End If

            'Set Vendor Id
            AlertVendortobeSaved.VendorID = VendorId
            AlertVendortobeSaved.IsDismissed = IsDismissed

            If IsNewAlert Then
                AlertVendortobeSaved.Save()
            Else
                AlertVendortobeSaved.Update()
            End If

            ' Subscribers receive the saved model object after the store call returns, and only
            ' then is the dialog marked clean and closed.
            RaiseEvent AlertSaved(AlertVendortobeSaved)
            PageIsDirty = False
            ShowPopup = False
        End If

    End Sub


#End Region

#Region "Commands"

    Public ReadOnly Property PageLoadCommand As System.Windows.Input.ICommand
        Get
            ' Each read returns a new RelayCommand; the commands hold no state of their own.
            Return New RelayCommand(AddressOf OnPageLoad)
        End Get
    End Property

    Private Sub OnPageLoad(ByVal param As Object)

        ' Clears the dirty flag that the constructors' property assignments set, so a freshly
        ' opened popup cancels without a prompt.
        PageIsDirty = False
    End Sub

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)
        End Get
    End Property

    Public ReadOnly Property OnSave() As Windows.Input.ICommand

        Get

            Return New RelayCommand(AddressOf Save)
        End Get

    End Property
#End Region

End Class
