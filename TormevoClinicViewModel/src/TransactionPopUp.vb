Imports System.Windows.Input

''' <summary>
''' View model for the adjustment popup. It raises ONSaveButtonPressed only after a save passes
''' validation, and the handler then reads Amount and Reason.
''' </summary>
Public Class TransactionPopUp
    Inherits ViewModelBase
    Private m_Amount As Decimal

    Private m_Reason As String
    Private m_ShowPopup As Boolean
    
    Public Event ONSaveButtonPressed()

    Public Sub New()



        ' The popup starts clean, so cancelling before any edit closes it without a prompt.
        PageIsDirty = False



    End Sub
#Region "Properties"
    Public Property Reason As String
        Get
            Return m_Reason
        End Get
        Set(value As String)
            m_Reason = value
            ' Any assignment marks the popup dirty, even one that repeats the current value, so a
            ' later cancel will ask for confirmation.
            PageIsDirty = True
            RaisePropertyChanged("Reason")
        End Set
    End Property

    Public Property Amount As Decimal
        Get
            Return m_Amount
        End Get
        Set(value As Decimal)
            m_Amount = value
            PageIsDirty = True
            RaisePropertyChanged("Amount")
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

#End Region
#Region "Commands"
    ''' <summary>
    ''' Command for save adjustment Button
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OnSaveAdjustmentCommand As ICommand
        Get
            ' Each read builds a new RelayCommand, so the command instance is never shared between
            ' bindings.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnSaveAdjustment))
        End Get
    End Property
    ''' <summary>
    ''' Command for cancel adjustment button
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancelAdjustment))
        End Get
    End Property
#End Region
#Region "Validation"
    ''' <summary>
    '''  Validation method for Property values
    ''' </summary>
    ''' <param name="Propertyname"></param>
    ''' <remarks></remarks>
    Private Sub Validate(Propertyname As String)
        'Validate method add error/warning message for property and return total error/warning counts
        ClearValidationErrors(Propertyname)

        If Propertyname = "Amount" Then

            ' Only zero is rejected. Negative amounts pass, so an adjustment can go in either
            ' direction.
            If Amount = 0 Then
                AddValidationError(Propertyname, StringTable.Finance.RebateInvoiceMessages.ValidationErrorMessages.ZeroAdjusmentAmount, MessageType.Erratum)
            End If
        End If
    End Sub
#End Region

#Region "Functions"



    ''' <summary>
    ''' ON Save Command on the save adjustment transaction pop up
    ''' </summary>
    ''' <param name="NavigateTo"></param>
    ''' <remarks></remarks>
    Private Sub OnSaveAdjustment(ByVal NavigateTo As Object)
        ' Amount is validated here only when HasBeenValidated("") reports False. IsValid then
        ' decides whether the popup closes.
        If HasBeenValidated("") = False Then
            Me.Validate("Amount")
        End If
        If IsValid = True Then
            ' The popup is hidden before the event is raised. An invalid save leaves it open and
            ' shows the error summary instead.
            ShowPopup = False
            RaiseEvent ONSaveButtonPressed()
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub


    ''' <summary>
    ''' On cancel adjustment command on the popup
    ''' </summary>
    ''' <param name="NavigateTo"></param>
    ''' <remarks></remarks>
    Private Sub OnCancelAdjustment(ByVal NavigateTo As Object)
        ' A popup that is unchanged or read-only closes at once, as if the user had answered No.
        If Me.PageIsDirty = True AndAlso Me.PageIsReadOnly = False Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    ''' <summary>
    '''On cancel confirmation popup message
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' No closes without saving. Yes attempts a save, which can still keep the popup open when
        ' the amount is invalid. Cancel leaves the popup unchanged.
        If e.Result = MessageBoxResult.No Then
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnSaveAdjustment(Nothing)
        End If
    End Sub
#End Region

End Class
