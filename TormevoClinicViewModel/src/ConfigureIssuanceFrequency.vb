' A popup view model for choosing a family's issuance frequency from the list held by
' ConfigurationVM. The constructor wraps the family's current frequency as the first selection.
' The save command calls SaveFamily, and only when it reports a change does it raise
' OnIssuanceFrequencySelected, post a success message and clear the dirty flag. Cancel asks for
' confirmation when the page is dirty.
Imports Tormevo.Model

Public Class ConfigureIssuanceFrequency
    Inherits ViewModelBase

#Region "Constructor"

    Private m_Family As Model.Family

    Public Sub New(Family As Model.Family)
        m_Family = Family
        ' Set through the field, so the page does not start dirty.
        m_SelectedIssuanceFrequency = New Tormevo.Clinic.ViewModel.Lookup.IssuanceFrequency(m_Family.IssuanceFrequency)
    End Sub

#End Region

#Region "Public Members"

    Public Event OnIssuanceFrequencySelected()

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set

    End Property

    Private m_SelectedIssuanceFrequency As Tormevo.Clinic.ViewModel.Lookup.IssuanceFrequency
    Public Property SelectedIssuanceFrequency As Tormevo.Clinic.ViewModel.Lookup.IssuanceFrequency
        Get
            Return m_SelectedIssuanceFrequency
        End Get
        Set(ByVal value As Tormevo.Clinic.ViewModel.Lookup.IssuanceFrequency)
            m_SelectedIssuanceFrequency = value
            Me.PageIsDirty = True
            RaisePropertyChanged("SelectedIssuanceFrequency")
        End Set
    End Property

    Public ReadOnly Property IssuanceFrequencies As IList(Of Lookup.IssuanceFrequency)
        Get
            ' Returns the shared list from ConfigurationVM on each read rather than a copy kept
            ' here.
            Return ConfigurationVM.IssuanceFrequency
        End Get
    End Property

#Region "Command Bindings"

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPopupOk, Function() Not Me.PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPopupCancel)
        End Get
    End Property

#End Region

#End Region

#Region "Private Methods"
    Private Sub OnPopupOk(ByVal NavigateTo As Object)
        If Not SaveFamily() Then
        Else
            RaiseEvent OnIssuanceFrequencySelected()
            PostStatusMessage(StringTable.Food.IssuanceFrequencyConfiguration.InformationMessages.IssuanceFrequencyUpdateSuccess)
            Me.PageIsDirty = False
        End If
        ' Closes even when SaveFamily returned False, so choosing the current frequency just
        ' closes without a message.
        ShowPopup = False
    End Sub

    Private Sub OnPopupCancel(ByVal NavigateTo As Object)
        If Me.PageIsDirty AndAlso Not Me.PageIsReadOnly Then
            ShowMessageBox(
                   StringTable.GeneralCancelMessage,
                   "Confirm Save",
                   MessageBoxButton.YesNoCancel,
                   MessageBoxImage.Exclamation,
                     New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnCancelConfirmation),
                   False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' Yes saves and closes, No closes without saving, and Cancel leaves the popup open.
        If Param.Result = MessageBoxResult.Yes Then
            OnPopupOk(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            ShowPopup = False
        End If
    End Sub

    Public Function SaveFamily() As Boolean
        ' Returns False without writing when nothing is selected, or when the selected ID equals
        ' the family's current ID. A family with no frequency ID accepts any selection.
        If Me.SelectedIssuanceFrequency Is Nothing OrElse (Me.m_Family.IssuanceFrequencyID IsNot Nothing AndAlso Me.SelectedIssuanceFrequency.ID = Me.m_Family.IssuanceFrequencyID) Then
            Return False
        End If

        Me.m_Family.IssuanceFrequencyID = Me.SelectedIssuanceFrequency.ID
        ' The new ID is set on the family before UpdateIssuanceFrequency is called, and True is
        ' returned once that call returns.
        Me.m_Family.UpdateIssuanceFrequency()

        Return True
    End Function

#End Region
End Class
