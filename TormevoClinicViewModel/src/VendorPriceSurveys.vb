' Drives a vendor's price survey screen. On construction it takes the current vendor from
' VendorShell, loads that vendor's submitted surveys into PriceSurveySearchResults, and looks up
' the current submitted survey and any unsubmitted one, wrapping each in a
' PriceSurveySearchResult. The visibility flags have no fields of their own: they are derived from
' whether those two survey properties are Nothing. Edit and new commands pass an ID to
' VendorPriceSurvey.Open. Delete commands first show a confirmation box, and its callback does the
' deletion and refreshes state. Upload opens a popup; its Upload button handler reads the chosen
' file, converts it into a survey and opens it once the user confirms.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Transactions
Imports Tormevo.Model
Imports System.Windows
Imports System.Windows.Input

Public Class VendorPriceSurveys
    Inherits ViewModelBase

#Region "Class level variables"

    ''' <summary>
    ''' This starts as an empty vendor, but the constructor replaces it with
    ''' VendorShell.CurrentVendor, and its ID keys every model query in this class.
    ''' </summary>
    Private m_VendorModel As New Model.Vendor
    Private m_CurrentPriceSurvey As PriceSurveySearchResult
    Private m_UnsubmittedPriceSurvey As PriceSurveySearchResult
    Private m_NoCurrentPriceSurveyMessage As String
    Private m_IsSearchResultsVisible As Boolean
#End Region

#Region "Public properties"

    Public Property CurrentPriceSurvey As PriceSurveySearchResult
        Get
            Return m_CurrentPriceSurvey
        End Get
        Set(ByVal value As PriceSurveySearchResult)
            m_CurrentPriceSurvey = value
            ' The two derived flags are notified here too, since they read this property and
            ' bindings only refresh when a change is raised.
            RaisePropertyChanged("CurrentPriceSurvey", "IsCurrentPriceSurveyVisible", "IsCurrentPriceSurveyNotVisible")
        End Set
    End Property
    Public Property UnsubmittedPriceSurvey As PriceSurveySearchResult
        Get
            Return m_UnsubmittedPriceSurvey
        End Get
        Set(ByVal value As PriceSurveySearchResult)
            m_UnsubmittedPriceSurvey = value
            RaisePropertyChanged("UnsubmittedPriceSurvey", "IsUnsubmittedPriceSurveyVisible", "IsUnsubmittedPriceSurveyNotVisible")
        End Set
    End Property
    ''' <summary>
    ''' True when an unsubmitted survey was found, paired with its negation below so the view can
    ''' bind either state directly.
    ''' </summary>
    Public ReadOnly Property IsUnsubmittedPriceSurveyVisible As Boolean
        Get
            Return (UnsubmittedPriceSurvey IsNot Nothing)
        End Get
    End Property
    Public ReadOnly Property IsUnsubmittedPriceSurveyNotVisible As Boolean
        Get
            Return Not IsUnsubmittedPriceSurveyVisible
        End Get
    End Property
    Public ReadOnly Property IsCurrentPriceSurveyVisible As Boolean
        Get
            Return (CurrentPriceSurvey IsNot Nothing)
        End Get
    End Property
    Public ReadOnly Property IsCurrentPriceSurveyNotVisible As Boolean
        Get
            Return Not IsCurrentPriceSurveyVisible
        End Get
    End Property
    Public Property NoCurrentPriceSurveyMessage As String
        Get
            Return m_NoCurrentPriceSurveyMessage
        End Get
        Set(ByVal value As String)
            m_NoCurrentPriceSurveyMessage = value
            RaisePropertyChanged("NoCurrentPriceSurveyMessage")
        End Set
    End Property
    Public Property IsSearchResultsVisible As Boolean
        Get
            Return m_IsSearchResultsVisible
        End Get
        Set(value As Boolean)
            m_IsSearchResultsVisible = value
            RaisePropertyChanged("IsSearchResultsVisible")
        End Set
    End Property


    ''' <summary>
    ''' Plain auto-property that raises no change notification; OnEditPriceSurvey reads it and does
    ''' nothing while it is Nothing.
    ''' </summary>
    Public Property SelectedPriceSurveyResult As PriceSurveySearchResult

    Private m_PriceSurveySearchResults As ObservableCollection(Of PriceSurveySearchResult)
    Public Property PriceSurveySearchResults As ObservableCollection(Of PriceSurveySearchResult)
        Set(value As ObservableCollection(Of PriceSurveySearchResult))
            m_PriceSurveySearchResults = value
            RaisePropertyChanged("PriceSurveySearchResults")
        End Set
        Get
            Return m_PriceSurveySearchResults
        End Get
    End Property

    Private m_UploadFilePopup As UploadFilePopup
    Public Property UploadFilePopup As UploadFilePopup
        Get
            Return m_UploadFilePopup
        End Get
        Set(value As UploadFilePopup)
            m_UploadFilePopup = value
            RaisePropertyChanged("UploadFilePopup")
        End Set
    End Property

    Public Property AuditDetailsVM As AuditDetails

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The order matters: the vendor must be set before InitializeProperties queries by its ID, and
    ''' InitializeAuditDetails copies from the surveys that InitializeProperties assigns.
    ''' </summary>
    Public Sub New()
        HelpLink = Help.Price_Survey
        m_VendorModel = VendorShell.CurrentVendor
        ListenForErrorChanges = True
        InitializeProperties()
        InitializeAuditDetails()
    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each command getter builds a new RelayCommand on every read; the edit commands need only
    ''' read access to Vendors, while new and delete need update access.
    ''' </summary>
    Public ReadOnly Property EditUnsubmittedPriceSurveyCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnEditUnsubmittedPriceSurvey), Function(x) SecurityManager.HasAccess(PrivilegeConstants.Vendors))
        End Get
    End Property

    Public ReadOnly Property DeleteUnsubmittedPriceSurveyCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnDeleteUnsubmittedPriceSurvey), Function(x) SecurityManager.HasUpdateAccess(PrivilegeConstants.Vendors))
        End Get
    End Property

    Public ReadOnly Property NewPriceSurveyCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnNewPriceSurveyCommand), Function(x) SecurityManager.HasUpdateAccess(PrivilegeConstants.Vendors))
        End Get
    End Property

    Public ReadOnly Property EditPriceSurveyCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnEditPriceSurvey), Function(x) SecurityManager.HasAccess(PrivilegeConstants.Vendors))
        End Get
    End Property

    Public ReadOnly Property DeletePriceSurveyCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnDeletePriceSurveyCommand), Function(x) SecurityManager.HasUpdateAccess(PrivilegeConstants.Vendors))
        End Get
    End Property
    Public ReadOnly Property UploadCommand As ICommand
        Get
            ' Upload is gated by its own PriceSurveyUpload privilege rather than the Vendors one.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnUpload), Function(x) SecurityManager.HasUpdateAccess(PrivilegeConstants.PriceSurveyUpload))
        End Get
    End Property

    Public ReadOnly Property BackCommand As ICommand
        Get
            ' No can-execute predicate is given, so going back is not tied to any privilege.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnBack))
        End Get
    End Property

#End Region

#Region "Private Helper Methods"

    ''' <summary>
    ''' Rebuilds the submitted list, then assigns each survey only when the model finds one, so a
    ''' value already held is kept if nothing is found; callers that reload must clear both
    ''' properties first.
    ''' </summary>
    Private Sub InitializeProperties()
        PopulatePriceSurveyList()
        ' If there is a price survey this month and it has been submitted show it...
        Dim PriceSurveySubmitted As Model.PriceSurvey = Model.PriceSurvey.GetCurrentPriceSurvey(m_VendorModel.ID, Nothing)
        If (Not PriceSurveySubmitted Is Nothing) Then
            CurrentPriceSurvey = New PriceSurveySearchResult(PriceSurveySubmitted)
            RaisePropertyChanged("CurrentPriceSurvey", "IsCurrentPriceSurveyVisible", "IsCurrentPriceSurveyNotVisible")
        End If

        ' If there is one NOT SUBMITTED then show it
        Dim PriceSurveyNotSubmitted As Model.PriceSurvey = Model.PriceSurvey.GetUnsubmittedPriceSurvey(m_VendorModel.ID)
        If (Not PriceSurveyNotSubmitted Is Nothing) Then
            UnsubmittedPriceSurvey = New PriceSurveySearchResult(PriceSurveyNotSubmitted)
            RaisePropertyChanged("UnsubmittedPriceSurvey", "IsUnsubmittedPriceSurveyVisible", "IsUnsubmittedPriceSurveyNotVisible")
        End If

        ' Assigned whether or not a current survey exists; the visibility flags decide which of
        ' the two states the view reflects.
        NoCurrentPriceSurveyMessage = StringTable.PriceSurvey.InformationalMessages.NoCurrentPriceSurvey

    End Sub

    ''' <summary>
    ''' Prefers the current submitted survey, then the unsubmitted one; with neither, the
    ''' AuditDetails keeps its defaults. It is only called from the constructor, so later reloads do
    ''' not refresh these values.
    ''' </summary>
    Private Sub InitializeAuditDetails()
        AuditDetailsVM = New AuditDetails()

        If CurrentPriceSurvey IsNot Nothing Then
            AuditDetailsVM.CreatedDate = CurrentPriceSurvey.PriceSurvey.CreatedDate
            AuditDetailsVM.CreatedByUser = CurrentPriceSurvey.PriceSurvey.CreatedBy
            AuditDetailsVM.LastModifiedDate = CurrentPriceSurvey.PriceSurvey.LastModifiedDate
            AuditDetailsVM.LastModifiedByUser = CurrentPriceSurvey.PriceSurvey.LastModifiedBy
        ElseIf UnsubmittedPriceSurvey IsNot Nothing Then
            AuditDetailsVM.CreatedDate = UnsubmittedPriceSurvey.PriceSurvey.CreatedDate
            AuditDetailsVM.CreatedByUser = UnsubmittedPriceSurvey.PriceSurvey.CreatedBy
            AuditDetailsVM.LastModifiedDate = UnsubmittedPriceSurvey.PriceSurvey.LastModifiedDate
            AuditDetailsVM.LastModifiedByUser = UnsubmittedPriceSurvey.PriceSurvey.LastModifiedBy
        End If
    End Sub

    ''' <summary>
    ''' A fresh collection replaces the old one, so the setter's notification rebinds the view;
    ''' IsSearchResultsVisible becomes True even when the vendor has no submitted surveys.
    ''' </summary>
    Private Sub PopulatePriceSurveyList()
        Dim results = Model.PriceSurvey.GetSubmittedPriceSurveysByVendor(m_VendorModel.ID)

        PriceSurveySearchResults = New ObservableCollection(Of PriceSurveySearchResult)()
        For Each result In results
            PriceSurveySearchResults.Add(New PriceSurveySearchResult(result))
        Next
        Me.IsSearchResultsVisible = True
        RaisePropertyChanged("PriceSurveySearchResults")
    End Sub

    Private Sub OnEditUnsubmittedPriceSurvey(value As Object)
        If (UnsubmittedPriceSurvey IsNot Nothing) Then
            Tormevo.Clinic.ViewModel.VendorPriceSurvey.Open(UnsubmittedPriceSurvey.ID, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Nothing is passed as the callback parameter because the callback reads
    ''' UnsubmittedPriceSurvey directly; no deletion happens until the user answers.
    ''' </summary>
    Private Sub OnDeleteUnsubmittedPriceSurvey(value As Object)
        ShowMessageBox(StringTable.PriceSurvey.PromptMessages.NotSubmittedPriceSurveyDeleteConfirmation,
           "Delete Not Submitted Price Survey", MessageBoxButton.OkCancel, MessageBoxImage.Information,
                       Nothing, AddressOf OnDeleteUnsubmittedPriceSurveyMessageBoxOkCancel, False, False)
    End Sub

    Public Sub OnDeleteUnsubmittedPriceSurveyMessageBoxOkCancel(Param As MessageBoxButtonPressedEventArgs)
        ' The callback runs after the prompt closes, so the survey is checked again; Cancel, or a
        ' survey already cleared, leaves everything unchanged.
        If (UnsubmittedPriceSurvey IsNot Nothing AndAlso Param.Result = MessageBoxResult.Ok) Then
            ' Unsubmitted surveys are deleted with DeletePriceSurvey, whereas submitted ones below
            ' go through SoftDeletePriceSurvey.
            Model.PriceSurvey.DeletePriceSurvey(UnsubmittedPriceSurvey.ID)

            ' Send informational message
            Dim eventArgsInformational = New Events.StatusMessageEventArgs(StringTable.PriceSurvey.InformationalMessages.DeleteSuccess,
                                   Events.StatusMessageTypeEnum.Informational)

            EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent)().Publish(eventArgsInformational)

            ' Clearing through the setter flips both unsubmitted visibility flags; the submitted
            ' list is not reloaded here.
            UnsubmittedPriceSurvey = Nothing

        End If
    End Sub

    Private Sub OnNewPriceSurveyCommand(value As Object)
        ' ID 0 is passed instead of an existing survey's ID, below the ID > 0 threshold that the
        ' submitted-survey delete requires.
        Tormevo.Clinic.ViewModel.VendorPriceSurvey.Open(0, Nothing)
    End Sub

    Private Sub OnEditPriceSurvey(value As Object)
        If (SelectedPriceSurveyResult IsNot Nothing) Then
            Tormevo.Clinic.ViewModel.VendorPriceSurvey.Open(SelectedPriceSurveyResult.ID, Nothing)
        End If
    End Sub
    Private Sub OnDeletePriceSurveyCommand(value As Object)
        Dim canSoftDelete As Boolean = True

        ' The command parameter is forwarded unchanged as PassedParameter, so the callback deletes
        ' whatever item the view supplied rather than SelectedPriceSurveyResult.
        ShowMessageBox(StringTable.PriceSurvey.PromptMessages.PriceSurveyDeleteConfirmation,
           "Delete Existing Price Survey", MessageBoxButton.OkCancel, MessageBoxImage.Information,
                       value, AddressOf OnDeletePriceSurveyMessageBoxOkCancel, False, False)
    End Sub

    ''' <summary>
    ''' Deletes only when OK was pressed, a parameter exists and its ID is above 0; for example, a
    ''' result with ID 0 is ignored without any message.
    ''' </summary>
    Public Sub OnDeletePriceSurveyMessageBoxOkCancel(Param As MessageBoxButtonPressedEventArgs)
        If (Param.Result = MessageBoxResult.Ok) Then
            If Param.PassedParameter IsNot Nothing Then
                ' This implicit conversion throws InvalidCastException if the passed parameter is
                ' not a PriceSurveySearchResult.
                Dim deletedPriceSurvey As PriceSurveySearchResult = Param.PassedParameter
                If (deletedPriceSurvey.ID > 0) Then
                    Model.PriceSurvey.SoftDeletePriceSurvey(deletedPriceSurvey.ID)

                    ' Send informational message
                    Dim eventArgsInformational = New Events.StatusMessageEventArgs(StringTable.PriceSurvey.InformationalMessages.DeleteSuccess,
                                           Events.StatusMessageTypeEnum.Informational)

                    EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent)().Publish(eventArgsInformational)

                    ' Both surveys are cleared before reloading because InitializeProperties only
                    ' assigns values it finds; without this, a deleted current survey would stay
                    ' displayed.
                    CurrentPriceSurvey = Nothing
                    UnsubmittedPriceSurvey = Nothing
                    InitializeProperties()
                End If
            End If
        End If
    End Sub

    Private Sub OnUpload(value As Object)
        ' A new popup is created on each upload, and the handler is attached to that instance
        ' only.
        UploadFilePopup = New UploadFilePopup()
        UploadFilePopup.SelectedPath = String.Empty
        UploadFilePopup.ShowPopup = True
        AddHandler UploadFilePopup.UploadButtonPressed, AddressOf OnUploadUploadFilePopup

        RaisePropertyChanged()
    End Sub

    Private Sub OnBack(value As Object)
        ' Publishes the navigate-back event with no payload; whatever listens to it performs the
        ' navigation.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of Tuple(Of String, MessageType))
        Get
            Return MyBase.ValidationErrors
        End Get
    End Property

    Private Sub OnSearchResultsDoubleClick(e As Object)
        Dim eventParms As EventParameters = CType(e, EventParameters)
        If eventParms.CommandParameter.ToString = "RowDoubleClick" Then

        End If

        RaisePropertyChanged()
    End Sub

    Private Sub OnUploadUploadFilePopup()
        ' An empty or missing path does nothing. The file is opened read-only, and Finally closes
        ' the stream whether conversion succeeds, fails validation or throws anything else.
        If Not String.IsNullOrEmpty(UploadFilePopup.SelectedPath) Then
            Dim fs As System.IO.FileStream = Nothing
            Dim message As String = String.Empty
            Try
                fs = New System.IO.FileStream(UploadFilePopup.SelectedPath, IO.FileMode.Open, IO.FileAccess.Read)
                Dim priceSurvey = Model.PriceSurvey.ConvertUploadedFileToPriceSurvey(fs, VendorShell.CurrentVendor.ID)
                ' The converted survey travels as the message box parameter, so OnOk receives it
                ' once the user dismisses the confirmation.
                ShowMessageBox(String.Concat(priceSurvey.PostUploadMessage, vbCrLf), "Confirmation", MessageBoxButton.OK, MessageBoxImage.Information, priceSurvey, AddressOf OnOk, False, False)

            Catch e As Model.ValidationExceptions.PriceSurveyValidationException
                ' Only validation failures are caught and reported with a retry hint; any other
                ' exception propagates after the stream is closed.
                ShowMessageBox(String.Concat(e.Message, vbCrLf, StringTable.PriceSurvey.ValidationErrorMessages.RetryUpload), "Upload Validation", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
            Finally
                If fs IsNot Nothing Then fs.Close()
            End Try
        End If
    End Sub

    Private Sub OnOk(e As MessageBoxButtonPressedEventArgs)
        Dim updatedPriceSurvey As Model.PriceSurvey = TryCast(e.PassedParameter, Model.PriceSurvey)
        If updatedPriceSurvey IsNot Nothing Then
            ' The editor opens only when the converted survey has at least one UPC entry; an
            ' upload that yields none stops after the confirmation box.
            If updatedPriceSurvey.PriceSurveyUpcs IsNot Nothing AndAlso updatedPriceSurvey.PriceSurveyUpcs.Count > 0 Then
                Clinic.ViewModel.VendorPriceSurvey.Open(PriceSurveyVM.PreparePriceSurvey(updatedPriceSurvey, False, False))
            End If
        End If
    End Sub


#End Region

End Class
