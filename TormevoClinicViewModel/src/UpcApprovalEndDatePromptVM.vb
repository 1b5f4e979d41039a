' Runs a popup that asks for the last date on which an item's approval stays valid. The OK command
' validates the date and, when a date is present, hides the popup and raises OKButtonPressed so
' the owner can do the saving. The cancel command may first confirm with the user through a
' Yes/No/Cancel message box. Validation runs whenever the date is assigned, and
' CheckPreSaveValidation forces that run for a date never assigned, which is how OnOk catches an
' empty field.
Imports Tormevo.Framework.Core.ObjectExtensions
Imports Tormevo.Clinic.ViewModel.Resources

Public Class UpcApprovalEndDatePromptVM
    Inherits ViewModelBase

    '****************************************************************************************************
    ' Events
    '****************************************************************************************************
    Public Event OKButtonPressed()
    '****************************************************************************************************
    ' Members
    '****************************************************************************************************
    Private m_EndApprovalAsOfDate As Date?              ' Date of last day to submit a price
    Private m_ShowPopup As Boolean                      ' Denotes whether or not the popup is shown

    Public Property EndApprovalAsOfDate As Date?
        Get
            Return m_EndApprovalAsOfDate
        End Get
        Set(value As Date?)
            m_EndApprovalAsOfDate = value
            ' Validating before the notification means bound controls see the current error state
            ' when they refresh.
            Validate()
            RaisePropertyChanged("EndApprovalAsOfDate")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    ' This is fired when the Ok button is clicked
    Public ReadOnly Property BPOkCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(param) OnOk(param))
        End Get
    End Property
    ' This is fired when the cancel button is clicked
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(param) OnCancel(param))
        End Get
    End Property

    ''' <summary>
    ''' On failure the popup stays open, so the validation error stays visible to the user.
    ''' </summary>
    Private Sub OnOk(ByVal param As Object)
        ' Perform any final validation    
        CheckPreSaveValidation()

        ' if valid, hide popup
        If (Not IsValid) Then
            Exit Sub
        Else
            ' Raise event for the actual price saving
            Me.ShowPopup = False
            ' The popup is hidden before the event fires, so the handler already sees ShowPopup as
            ' False.
            RaiseEvent OKButtonPressed()
        End If
    End Sub

    Private Sub OnCancel(ByVal param As Object)
        ' A clean or read-only page closes at once, handled exactly like a "No" answer.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' Yes saves through the same path as OK. Cancel matches neither branch and leaves the
        ' popup open.
        If e.Result = MessageBoxResult.No Then
            Me.ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnOk(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Perform validation
    ''' </summary>
    Private Sub Validate()
        Dim propNameFromResxFile As String = String.Empty

        ' Clear all validation errors
        ClearValidationErrors("EndApprovalAsOfDate")

        ' Date required
        If (Not m_EndApprovalAsOfDate.HasValue) Then
            propNameFromResxFile = String.Empty
            AddValidationError("EndApprovalAsOfDate", StringTable.Upc.ValidationErrorMessages.EndApprovalAsOfDateRequired, MessageType.Erratum)
        End If
    End Sub


    Public Overrides Sub CheckPreSaveValidation()

        ' Assigning the field back to its own property runs Validate, so a date the user never
        ' touched still produces the required-date error.
        If (Not HasBeenValidated("EndApprovalAsOfDate")) Then
            EndApprovalAsOfDate = m_EndApprovalAsOfDate
        End If

    End Sub
End Class
