' Drives the add, edit and view popup for a single outreach campaign activity, exposing the
' activity's fields as bindable properties that read and write straight through to the wrapped
' model object. The constructor picks the title and editability from the ActionMode, then clears
' the dirty flag last. Each editable setter marks the page dirty, and the validated ones also
' clear that field's validation errors. Save and Cancel commands route through Validate, and on
' success the popup hides itself and raises SaveButtonPressed for the owner to act on. Cancel on a
' dirty edit asks Yes/No/Cancel, where Yes takes the save path.
Imports Tormevo.Core.Logging
Imports Tormevo.Model
Imports Tormevo.Core
Imports Tormevo.Core.UserPermissions
Imports Tormevo.Services.Contracts
Imports Tormevo.Core.Messages
Imports System.ServiceModel
Imports System.ComponentModel

Public Class OutreachCampaignActivityDetailPopup
    Inherits ViewModelBase

#Region "Constructor"

    Public Sub New(ByVal OutreachCampaignActivity As OutreachCampaignActivity, ByVal ActionMode As ActionMode)

        Me.SelectedOutreachCampaignActivity = OutreachCampaignActivity
        Me.MessageBoxVM = New MessageBoxVM

        Me.ActionMode = ActionMode
        ' View mode (any value other than Add or Edit) leaves IsEditMode at its default False,
        ' which makes OnSave do nothing and lets OnCancel close without prompting.
        If ActionMode = Clinic.ViewModel.ActionMode.Add Then

            Me.PopupTitle = "Add Campaign Activity"
            Me.IsEditMode = True

        ElseIf ActionMode = Clinic.ViewModel.ActionMode.Edit Then

            Me.PopupTitle = "Edit Campaign Activity"
            Me.IsEditMode = True

        Else

            Me.PopupTitle = "View Campaign Activity"

        End If

        Me.HelpLink = Help.Outreach_Campaign_Management
        Me.ListenforErrorChanges = True
        ' Must follow the PopupTitle assignment, because the PopupTitle setter marks the page
        ' dirty; without this reset a freshly opened popup would prompt on Cancel.
        Me.PageIsDirty = False

    End Sub

#End Region

#Region "Events"

    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()

#End Region

#Region "Private Member Variables"

    Private m_ActionMode As ActionMode

    ''' <summary>
    ''' The constructor replaces this New instance with its argument, and every field property below
    ''' reads and writes through whichever object this holds.
    ''' </summary>
    Private m_SelectedOutreachCampaignActivity As New OutreachCampaignActivity
    Private m_ShowPopup As Boolean

    Private m_IsEditMode As Boolean
    Private m_PopupTitle As String

#End Region

#Region "Public Properties"

    Public Property OutreachCampaignActivityID() As String

        Get

            ' An ID of 0 is shown as empty text rather than "0".
            If m_SelectedOutreachCampaignActivity.ID = 0 Then

                Return String.Empty

            Else

                Return m_SelectedOutreachCampaignActivity.ID.ToString()

            End If

        End Get

        Set(ByVal value As String)

            ' CInt needs numeric text, so an empty string, such as the getter returns for ID 0,
            ' raises an exception here. Unlike the other field setters, this one does not mark the
            ' page dirty.
            m_SelectedOutreachCampaignActivity.ID = CInt(value)

            RaisePropertyChanged("OutreachCampaignActivityID")

        End Set

    End Property

    Public Property ActionMode() As ActionMode

        Get
            Return m_ActionMode
        End Get

        Set(ByVal value As ActionMode)
            m_ActionMode = value
        End Set

    End Property

    Public Property OutreachCampaignID() As Integer

        Get
            Return m_SelectedOutreachCampaignActivity.OutreachCampaignID
        End Get

        Set(ByVal value As Integer)

            m_SelectedOutreachCampaignActivity.OutreachCampaignID = value

            Me.PageIsDirty = True
            RaisePropertyChanged("OutreachCampaignID")

        End Set

    End Property

    Public Property Name() As String

        Get
            Return m_SelectedOutreachCampaignActivity.Name

        End Get

        Set(ByVal value As String)

            ' Clearing the field's old errors on every edit makes the message disappear as soon as
            ' the user changes the value; Validate re-checks everything later.
            Me.ClearValidationErrors("Name")

            m_SelectedOutreachCampaignActivity.Name = value

            Me.PageIsDirty = True
            RaisePropertyChanged("Name")

        End Set

    End Property

    Public Property Description() As String

        Get
            Return m_SelectedOutreachCampaignActivity.Description

        End Get

        Set(ByVal value As String)

            Me.ClearValidationErrors("Description")

            m_SelectedOutreachCampaignActivity.Description = value

            Me.PageIsDirty = True
            RaisePropertyChanged("Description")

        End Set

    End Property

    Public Property StartDate() As Nullable(Of Date)

        Get
            Return m_SelectedOutreachCampaignActivity.StartDate
        End Get

        Set(ByVal value As Nullable(Of Date))

            Me.ClearValidationErrors("StartDate")

            m_SelectedOutreachCampaignActivity.StartDate = value

            Me.PageIsDirty = True
            RaisePropertyChanged("StartDate")

        End Set

    End Property

    Public Property EndDate() As Nullable(Of Date)

        Get
            Return m_SelectedOutreachCampaignActivity.EndDate
        End Get

        Set(ByVal value As Nullable(Of Date))

            Me.ClearValidationErrors("EndDate")

            m_SelectedOutreachCampaignActivity.EndDate = value

            Me.PageIsDirty = True
            RaisePropertyChanged("EndDate")

        End Set

    End Property

    ''' <summary>
    ''' ManagerName and OutreachCampaignID are not validated, so their setters mark the page dirty
    ''' without clearing any errors.
    ''' </summary>
    Public Property ManagerName() As String

        Get
            Return m_SelectedOutreachCampaignActivity.ManagerName
        End Get

        Set(ByVal value As String)

            m_SelectedOutreachCampaignActivity.ManagerName = value

            Me.PageIsDirty = True
            RaisePropertyChanged("ManagerName")

        End Set

    End Property

    ''' <summary>
    ''' Swapping the wrapped activity raises no change notifications and leaves PageIsDirty alone,
    ''' so bound fields keep showing old values until something raises PropertyChanged for them.
    ''' </summary>
    Public Property SelectedOutreachCampaignActivity() As OutreachCampaignActivity

        Get
            Return m_SelectedOutreachCampaignActivity
        End Get

        Set(ByVal value As OutreachCampaignActivity)
            m_SelectedOutreachCampaignActivity = value
        End Set

    End Property

    Public Property ShowPopup() As Boolean

        Get
            Return Me.m_ShowPopup
        End Get

        Set(ByVal value As Boolean)
            Me.m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set

    End Property

    Public Property IsEditMode() As Boolean

        Get
            Return m_IsEditMode
        End Get

        Set(ByVal value As Boolean)
            m_IsEditMode = value
            RaisePropertyChanged("IsEditMode")
        End Set

    End Property

    Public Property PopupTitle() As String

        Get
            Return m_PopupTitle
        End Get

        Set(ByVal value As String)
            m_PopupTitle = value
            Me.PageIsDirty = True
            RaisePropertyChanged("PopupTitle")
        End Set

    End Property

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each read returns a new RelayCommand wrapping OnSave, so a binding that re-reads the
    ''' property gets a different instance.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Private Methods"

    Private Sub OnCancel(ByVal param As Object)

        ' Only an edited popup in an editable mode asks for confirmation; otherwise it closes at
        ' once.
        If PageIsDirty AndAlso IsEditMode Then

            Me.ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)

        Else

            Me.ShowPopup = False

        End If

    End Sub

    ''' <summary>
    ''' Yes tries to save, No discards and closes, and Cancel matches neither branch, so the popup
    ''' stays open with its edits intact.
    ''' </summary>
    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)

        If Param.Result = MessageBoxResult.Yes Then

            If IsEditMode Then

                If Me.Validate Then

                    ' The popup is hidden before SaveButtonPressed is raised, so handlers run with
                    ' ShowPopup already False.
                    ShowPopup = False

                    RaiseEvent SaveButtonPressed()

                Else

                    IsValidationErrorSummaryVisible = True
                    ' Re-marking the page dirty makes a later Cancel prompt again after a failed
                    ' save attempt.
                    PageIsDirty = True
                End If

            End If

        ElseIf Param.Result = MessageBoxResult.No Then

            ShowPopup = False

        End If

    End Sub

    Private Sub OnSave(ByVal param As Object)

        If Me.IsEditMode Then

            If Me.Validate() Then

                Me.ShowPopup = False

                RaiseEvent SaveButtonPressed()

            Else

                Me.IsValidationErrorSummaryVisible = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' Clears all earlier errors and records one error per failing check on the field it concerns.
    ''' It then raises PropertyChanged so bound controls show the error, and returns the base class
    ''' IsValid.
    ''' </summary>
    Public Function Validate() As Boolean

        Dim errorInGrid As String = String.Empty

        ClearAllValidationErrors()

        If Me.StartDate Is Nothing Then

            Me.AddValidationError("StartDate", StringTable.OutreachCampaign.ValidationErrorMessages.StartDate, MessageType.Erratum)
            RaisePropertyChanged("StartDate")

        End If

        If Me.EndDate Is Nothing Then

            Me.AddValidationError("EndDate", StringTable.OutreachCampaign.ValidationErrorMessages.EndDate, MessageType.Erratum)
            RaisePropertyChanged("EndDate")

        End If

        ' Only Nothing counts as missing here; an empty or blank string passes this check.
        If Me.Name Is Nothing Then

            Me.AddValidationError("Name", StringTable.OutreachCampaign.ValidationErrorMessages.Name, MessageType.Erratum)
            RaisePropertyChanged("Name")

        End If

        If Me.Description Is Nothing Then

            Me.AddValidationError("Description", StringTable.OutreachCampaign.ValidationErrorMessages.Description, MessageType.Erratum)
            RaisePropertyChanged("Description")

        End If

        ' Comparing two Nullable(Of Date) values yields Nothing when either is missing, and If
        ' treats that as False, so this check fires only when both dates are set. For example, a
        ' start two days after the end adds the error, while equal dates pass.
        If Me.StartDate > Me.EndDate Then

            Me.AddValidationError("StartDate", StringTable.OutreachCampaign.ValidationErrorMessages.EndDateAfterStartDate, MessageType.Erratum)
            RaisePropertyChanged("StartDate")

        End If

        Return IsValid

    End Function

#End Region

End Class
