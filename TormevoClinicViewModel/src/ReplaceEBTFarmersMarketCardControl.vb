Imports Tormevo.Model
Imports System.ComponentModel
Imports System.Windows.Input


''' <summary>
''' Popup model for replacing a farmers market card. It only validates input and raises
''' SaveButtonPressed. Storing the new card is left to whoever handles the event.
''' </summary>
Public Class ReplaceEBTFarmersMarketCardControl
    Inherits ViewModelBase


    ''' <summary>
    '''  Event that is fired when the Save action is pressed
    ''' </summary>
    Public Event SaveButtonPressed()

    Friend Property CardIssuanceVM As FarmersMarketCardIssuanceVM

    Public Sub New(ByVal CardIssuanceVM As FarmersMarketCardIssuanceVM, ByVal FamilyID As Integer, ByVal Individual As Individual, ByVal IsFoster As Boolean)
        Me.CardIssuanceVM = CardIssuanceVM
        ' The popup starts clean so Cancel closes without a prompt until a field is set.
        Me.PageIsDirty = False
        Me.ListenforErrorChanges = True
    End Sub

#Region "Member Variables"

    Private m_SelectedDeactivateReason As Lookup.DeactivateReason
    Private m_NewCardNumber As String
    Private m_ShowPopup As Boolean

#End Region

#Region "Interface Presentation Properties"

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    '''  Property that can be used to set the selected deactivate reason number.
    ''' </summary>
    ''' 
    Public Property SelectedDeactivateReason() As Lookup.DeactivateReason
        Get
            Return m_SelectedDeactivateReason
        End Get
        Set(value As Lookup.DeactivateReason)
            ' The old error for this field is cleared so it does not stay after the user
            ' changes the value. Any assignment marks the page dirty, even to the same value.
            Me.ClearValidationErrors("SelectedDeactivateReason")
            m_SelectedDeactivateReason = value

            'Set dirty flag
            Me.PageIsDirty = True

            RaisePropertyChanged("SelectedDeactivateReason")

        End Set
    End Property

    ''' <summary>
    ''' Property that can be used to set the new card number.
    ''' </summary>
    Public Property NewCardNumber() As String
        Get
            Return m_NewCardNumber
        End Get
        Set(value As String)
            ' As with the reason, clearing the error and marking the page dirty happens on
            ' every assignment.
            Me.ClearValidationErrors("NewCardNumber")

            'Set dirty flag
            Me.PageIsDirty = True

            m_NewCardNumber = value
            RaisePropertyChanged("NewCardNumber")
        End Set
    End Property

    ''' <summary>
    ''' Max length of a card number
    ''' </summary>
    Public ReadOnly Property CardNumberMaxLength As Integer
        Get
            Return SystemConfiguration.Current.EbtCardNumberLength
        End Get
    End Property

    ''' <summary>
    ''' Gets the card holder name
    ''' </summary>
    Public ReadOnly Property CardHolderName As String
        Get
            Return Me.CardIssuanceVM.CardHolderName
        End Get
    End Property

    ''' <summary>
    ''' Gets the old card number
    ''' </summary>
    Public ReadOnly Property OldCardNumber As String
        Get
            Return Me.CardIssuanceVM.CardNumber
        End Get
    End Property

    Private m_DeactivationReasons As IList(Of Lookup.DeactivateReason) = Nothing
    Public ReadOnly Property DeactivationReasons As IList(Of Lookup.DeactivateReason)
        Get
            ' The active lookup list is built on the first get and reused after that.
            m_DeactivationReasons = If(m_DeactivationReasons, Lookup.LookupBase.EnsureActiveLookups(Of Lookup.DeactivateReason)(Me.ConfigurationVM.DeactivateReason))
            Return m_DeactivationReasons
        End Get
    End Property

#End Region

#Region "Commands"

    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand(Sub(o As Object) Me.ReplaceCardSave())
        End Get
    End Property


    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(Sub(o As Object) Me.Cancel())
        End Get
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Validates and saves changes
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReplaceCardSave()
        ' Earlier errors are cleared first so IsValid reflects only this attempt.
        Me.ClearAllValidationErrors()
        ' Validate Control Properties
        EBTCardValidation.ValidateFarmersMarketCardNumber(Me, New System.ComponentModel.PropertyChangedEventArgs(NameOf(NewCardNumber)), NewCardNumber)
        EBTCardValidation.ValidateReplacementReason(Me, New System.ComponentModel.PropertyChangedEventArgs(NameOf(SelectedDeactivateReason)), SelectedDeactivateReason)
        ' The event fires only when both the card number and the reason pass. Otherwise the
        ' summary is shown and the popup stays open.
        If Me.IsValid Then
            RaiseEvent SaveButtonPressed()
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If

    End Sub

    ''' <summary>
    ''' Cancels replace without saving changes
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Cancel()

        ' A prompt is shown only when there are edits that could be saved. Otherwise the popup
        ' closes at once.
        If Me.PageIsDirty AndAlso Not Me.PageIsReadOnly Then
            'Prompt for save
            Me.ShowMessage()
        Else
            Me.ShowPopup = False
        End If

    End Sub

    ''' <summary>
    ''' Displays save message when cancelling for a page that is dirty
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ShowMessage()
        ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnCancelConfirmation), False)
    End Sub

    ''' <summary>
    ''' Processes results of save changes message
    ''' </summary>
    ''' <param Name="Param"></param>
    ''' <remarks></remarks>
    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)

        ' No closes the popup and drops the edits. Cancel leaves the popup open as it was.
        Select Case Param.Result
            Case MessageBoxResult.Yes
                ' Yes runs the same validation, so on failure the summary shows and the popup
                ' stays open.
                ReplaceCardSave()
            Case MessageBoxResult.No
                Me.ShowPopup = False
        End Select

    End Sub

#End Region

    Private ReadOnly m_ConfigurationVM As New ConfigurationVM

    ''' <summary>The configuration whose lookups (deactivation reasons) the popup lists.</summary>
    Public ReadOnly Property ConfigurationVM As ConfigurationVM
        Get
            Return m_ConfigurationVM
        End Get
    End Property

End Class
