Imports System
Imports System.Collections.Generic
Imports System.Data.Common
Imports Tormevo.Service.Contract.Messages.ApplicationUser
Imports Tormevo.Utility.Contracts
Imports Tormevo.Utility.Services
Imports Tormevo.Web.Common.MessageHandlers
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Framework.ViewModels
Imports Tormevo.ProxyService.Client
Imports Tormevo.Service.Contract
Imports Tormevo.Service.Contract.Messages
Imports Tormevo.Service.Contract.Messages.Hospital
Imports Tormevo.Web.Common
Imports Tormevo.Clinic.ViewModel.ConfigurationSectionClasses
Imports Tormevo.Common.Extensions
Imports System.Windows
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Clinic.ViewModel.Messages

''' <summary>
''' A popup over a Detail to allow the user to enter resolution information
''' </summary>
Public Class ResolutionReasonPopup
    Inherits ViewModelBase

#Region "Constructors"

    ''' <summary>
    ''' Constructor for the popup ViewModel
    ''' </summary>
    Public Sub New(CustomerServiceIssue As CreateCustomerServiceIssue)
        ' OnCancel needs this for its confirmation box, so it must not be Nothing.
        m_CustomerServiceIssue = CustomerServiceIssue

        ' Initialize sets the list field without change notification. This works because no view
        ' is bound while the object is being constructed.
        Initialize()
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Indicates that the user has clicked save
    ''' </summary>

    Public Event SaveButtonClicked()

    ''' <summary>
    ''' Indicates that the user has clicked cancel
    ''' </summary>
    Public Event CancelButtonClicked()
#End Region

#Region "Command Properties"

    ''' <summary>
    ''' Accessor for the Save Command
    ''' </summary>
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(Sub(Navigate As Object) OnSave(Navigate))
        End Get
    End Property

    ''' <summary>
    ''' Accessor for the BPCancel Command
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(Sub(Navigate As Object) OnCancel(Navigate))
        End Get
    End Property


#End Region

#Region "Public Properties"

    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Determines whether to show resolution reason popup
    ''' </summary>
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal Value As Boolean)
            m_ShowPopup = Value

            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_ResolutionReasons As IList(Of CustomerServiceIssueResolutionType)
    ''' <summary>
    ''' List of Resolution Reason items only
    ''' </summary>
    Public Property ResolutionReasons As IList(Of CustomerServiceIssueResolutionType)
        Get
            Return m_ResolutionReasons
        End Get
        Set(value As IList(Of CustomerServiceIssueResolutionType))
            m_ResolutionReasons = value

            RaisePropertyChanged("ResolutionReasons")
        End Set
    End Property

    Private m_SelectedResolutionReason As CustomerServiceIssueResolutionType
    ''' <summary>
    ''' Selected Resolution Reason
    ''' </summary>
    Public Property SelectedResolutionReason As CustomerServiceIssueResolutionType
        Get
            Return m_SelectedResolutionReason
        End Get
        Set(value As CustomerServiceIssueResolutionType)
            m_SelectedResolutionReason = value
            ' Any change drops this property's error, even a change to Nothing. The next save runs
            ' the check again and restores the error if it is still needed.
            ClearValidationErrors("SelectedResolutionReason")
            RaisePropertyChanged("SelectedResolutionReason")
        End Set

    End Property


#End Region

#Region "Member Variables"

    Private m_CustomerServiceIssue As CreateCustomerServiceIssue

#End Region

#Region "Methods"

    Private Sub Initialize()

        ' Populate the resolution reason lookup list
        m_ResolutionReasons = ConfigurationVM.CustomerServiceIssueResolutionTypes

    End Sub

    ''' <summary>
    ''' Handles "Cancel" button click action
    ''' </summary>
    Private Sub OnCancel(Navigate As Object)
        ' Cancel does not close the popup directly. It goes through the issue's message box, and
        ' the answer is handled in OnMessageBoxClosed.
        m_CustomerServiceIssue.ShowMessageBox("Are you sure you want to Cancel resolving the issue?", "Cancel?", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnMessageBoxClosed, False)
    End Sub

    Private Sub OnMessageBoxClosed(e As MessageBoxButtonPressedEventArgs)

        ' Only an explicit Yes hides the popup. No other result closes it, and cancelling never
        ' raises SaveButtonClicked.
        If e.Result = System.Windows.MessageBoxResult.Yes Then
            ShowPopup = False
        End If

        ' Else do nothing (user clicked "No" and we stay where we are with the reason popup intact.)
    End Sub

    ''' <summary>
    ''' Handles "Save" button click action
    ''' </summary>
    Private Sub OnSave(Navigate As Object)

        ClearAllValidationErrors()
        Validate()

        If IsValid Then
            ' Subscribers run before the popup hides, so a save handler still sees ShowPopup as
            ' True and can read SelectedResolutionReason. Only a valid selection reaches this
            ' event.
            RaiseEvent SaveButtonClicked()
            ShowPopup = False
        Else
            IsValidationErrorSummaryVisible = True
            ' Re-raising this after a failed check makes the bound selector re-read the property
            ' and pick up the error just added.
            RaisePropertyChanged("SelectedResolutionReason")
        End If

    End Sub

    Private Sub Validate()

        ClearAllValidationErrors()

        ' Only a missing selection fails. Any reason from the list is accepted.
        If m_SelectedResolutionReason Is Nothing Then
            AddValidationError("SelectedResolutionReason", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedResolutionReason, MessageType.Erratum)
        End If

    End Sub

#End Region

End Class
