' Captures one required name in a popup and hands it off by raising
' ForecastComponentRebateContractChangeNameCaptured once a save passes validation. Cancel prompts
' only when the name has been edited. Choosing Yes in that prompt saves. Choosing No clears the
' name and closes the popup. Any other answer leaves the popup open. Error tracking comes from the
' ViewModelBase members, fed by the local Validate routine.
Imports System.Windows

Public Class ForecastComponentRebateContractChangeHelperClass : Inherits ViewModelBase

#Region "Events"
    ''' <summary>
    ''' Carries no arguments, so handlers must read Name from this object before it is cleared by a
    ''' later cancel.
    ''' </summary>
    Public Event ForecastComponentRebateContractChangeNameCaptured()

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value

            ' Any assignment, even of the same value, marks the page dirty, so a later cancel will
            ' ask for confirmation.
            PageIsDirty = True

            Validate("Name")

            RaisePropertyChanged("Name")
        End Set
    End Property

#End Region

#Region "Commands"

    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built on every read of the property.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Attributes"
    Private Sub OnCancel(ByVal NavigateTo As Object)

        If PageIsDirty Then ' user is trying to navigate away from a page in edit mode.

            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnCancelConfirmation), False)

        Else
            ' With no pending edits the No answer is simulated, so cancelling closes the popup
            ' immediately without a prompt.
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If

    End Sub

    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' On Yes, a save that fails validation keeps the popup open with the error summary shown.
        If Param.Result = MessageBoxResult.Yes Then ' user wants to save, get right to it
            OnSave(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then ' user is cancelling or closing message box without saving
            PageIsDirty = False

            ' Set on the field, bypassing the setter, so clearing neither re-marks the page dirty
            ' nor runs validation; the change is still announced so the view shows the cleared name.
            m_Name = Nothing
            RaisePropertyChanged("Name")

            ShowPopup = False
        End If
    End Sub

    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private Sub OnSave(ByVal value As Object)
        ' All errors are wiped first, so IsValid below reflects only what this check records for
        ' Name.
        CheckPreSaveValidation()

        If IsValid Then
            IsValidationErrorSummaryVisible = False
            ShowPopup = False

            RaiseEvent ForecastComponentRebateContractChangeNameCaptured()

        Else
            ' The popup stays open so the user can correct the name.
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

#End Region

#Region "Overrides"
    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()
        If Not HasBeenValidated("Name") Then Validate("Name")
    End Sub

    Private Sub Validate(ByVal propertyName As String)
        Select Case (propertyName)
            Case "Name"
                ClearValidationErrors(propertyName)
                ' Only null or empty fails; a name of a single space passes.
                If String.IsNullOrEmpty(Me.Name) Then
                    AddValidationError(propertyName, StringTable.Finance.ForecastComponents.ValidationMessages.ForecastComponentNamecannotbeNull, MessageType.Erratum)
                End If
        End Select
    End Sub


#End Region
End Class
