' A view model for a popup that marks an application ineligible. The constructor stamps today's
' date and the logged-in user's ID onto the application at once. The user picks a reason from the
' configured list, and the setter writes it into the model. Save checks that a reason was chosen
' and persists the application. It then reloads the current individual, resets certification,
' publishes an update event and closes the popup by raising SaveButtonPressed. Cancel asks for
' confirmation only when there are unsaved edits; Yes goes through the same save path.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input

Public Class ApplicationInEligibilityDetermination
    Inherits ViewModelBase

#Region "Members"

    Private m_ApplicationInEligible As Model.Application

    Private m_SelectedInEligibilityReason As Lookup.ApplicationInEligibilityReason
    Private m_ShowPopup As Boolean
    Private m_PopupTitle As String

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Writes straight into the passed application, so the caller's object carries the date and
    ''' user stamps before any save happens; CurrentApplication must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal CurrentApplication As Model.Application)
        m_ApplicationInEligible = CurrentApplication

        m_ApplicationInEligible.InEligibilityDeterminationDate = Model.TormevoDate.Today
        m_ApplicationInEligible.InEligibilityDeterminedByAppUserID = Model.AppUser.LoggedInUser.ID
    End Sub
#End Region

#Region "Command Properties"

#End Region

#Region "Public Events"
    ''' <summary>
    ''' Event which notifies the caller (the WPF control) that the SaveButton was pressed
    ''' </summary>
    ''' <remarks>Added in support of the Certification Module</remarks>
    Public Event SaveButtonPressed()

    ''' <summary>
    ''' Event which notifies the caller (the WPF control) that the CancelButton was pressed
    ''' </summary>
    ''' <remarks>Added in support of the Certification Module</remarks>
    Public Event CancelButtonPressed()
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The application that will be modified with this disposition
    ''' </summary>
    Public Property ApplicationInEligible() As Model.Application
        Get
            Return m_ApplicationInEligible
        End Get
        Set(ByVal value As Model.Application)
            m_ApplicationInEligible = value

        End Set
    End Property


    ''' <summary>
    ''' The date the inEligibility was determined
    ''' </summary>
    Public ReadOnly Property InEligibilityDeterminationDate As Date
        Get
            ' Reads the nullable date's Value, so the held application must have a determination
            ' date; the constructor sets one, and any application assigned later through
            ' ApplicationInEligible needs one as well.
            Return m_ApplicationInEligible.InEligibilityDeterminationDate.Value
        End Get
    End Property


    ''' <summary>
    ''' The selected reason this Application was determined Inelibible 
    ''' </summary>
    Public Property SelectedInEligibilityReason() As Lookup.ApplicationInEligibilityReason
        Get
            Return m_SelectedInEligibilityReason
        End Get
        Set(ByVal value As Lookup.ApplicationInEligibilityReason)
            ' Every assignment marks the page dirty, even Nothing or the same reason again, so
            ' closing afterwards asks whether to save.
            PageIsDirty = True
            m_SelectedInEligibilityReason = value
            If m_SelectedInEligibilityReason IsNot Nothing Then
                ' Keeps the model in step so saving writes the chosen reason, and removes the
                ' error left by an earlier failed save.
                m_ApplicationInEligible.InEligibilityReason = m_SelectedInEligibilityReason.ApplicationInEligibilityReasonModel
                ClearValidationErrors("SelectedInEligibilityReason")
                IsValidationErrorSummaryVisible = False
            Else
                ' Clearing the reason clears it on the model too, so the next save fails the
                ' required-reason check.
                m_ApplicationInEligible.InEligibilityReason = Nothing
            End If

            RaisePropertyChanged("SelectedInEligibilityReason")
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

    Public Property PopupTitle() As String
        Get
            Return m_PopupTitle
        End Get
        Set(ByVal value As String)
            m_PopupTitle = value
            RaisePropertyChanged("PopupTitle")
        End Set
    End Property

    ''' <summary>
    ''' The Application in Eligibility reasons from which the user can select
    ''' </summary>
    Public ReadOnly Property ApplicationInEligibilityReasons As IList(Of Lookup.ApplicationInEligibilityReason)
        Get
            Return ConfigurationVM.ApplicationInEligibilityReasons
        End Get
    End Property


#End Region

    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            ' A new RelayCommand is built on every read; OnCancelConfirmation runs the save
            ' through this property.
            Return New RelayCommand(AddressOf OnInEligibilitySave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnPopupClose)
        End Get
    End Property

    ' Save ineligibile disposition
    Private Sub OnInEligibilitySave(ByVal param As Object)
        ' Clears errors from any earlier attempt first, so IsValid does not keep reporting a
        ' reason that has since been chosen.
        ClearAllValidationErrors()

        If Me.SelectedInEligibilityReason Is Nothing Then
            AddValidationError("SelectedInEligibilityReason", StringTable.ValidationErrorMessages.Application.InEligibilityDetermination.Required, MessageType.Erratum)
            ' Raising the change makes the bound selector re-read the property and show the new
            ' error.
            RaisePropertyChanged("SelectedInEligibilityReason")
        End If

        If IsValid Then
            ' Re-stamped at save time, so the ID recorded is that of the user logged in when
            ' saving, not when the popup was built.
            ApplicationInEligible.InEligibilityDeterminedByAppUserID = Model.AppUser.LoggedInUser.ID
            ApplicationInEligible.UpdateApplicationAsInEligible()
            ' Order matters: the ineligible update is saved first, the individual is reloaded to
            ' pick it up, certification is reset with LevelOfCareChange, and only then is the
            ' reloaded individual published for other views.
            Dim _individual = ParticipantServicesNavigationManager.Current.CurrentIndividual
            _individual.ReloadApplication()
            _individual.ResetCertificationStatus(Model.WICStatusChangeAction.LevelOfCareChange)
            EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(_individual)
            ' Dirty is cleared before the popup closes, so a later close does not ask to save
            ' again.
            PageIsDirty = false
            ShowPopup = False
            RaiseEvent SaveButtonPressed()
        End If
    End Sub

    Private Sub OnPopupClose(ByVal NavigateTo As Object)
        ' Prompts only when there are edits on an editable page; otherwise it acts as if No were
        ' pressed and closes without saving.
        If Me.PageIsDirty AndAlso Me.PageIsReadOnly = False Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel,
                           MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub
    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' Yes runs the save, which leaves the popup open if validation fails. No closes and raises
        ' CancelButtonPressed. Cancel does nothing, so the popup stays open.
        If Param.Result = MessageBoxResult.Yes Then
            BPSaveCommand.Execute(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            ShowPopup = False
            RaiseEvent CancelButtonPressed()
        End If
    End Sub

End Class
