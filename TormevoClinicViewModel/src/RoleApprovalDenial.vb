' View model for a dialog that denies a set of role approval requests, wrapping a model object
' that holds the reason and the denied items. Bound properties write straight into that model and
' mark the page dirty. The save command asks the model to update the denied items, reports each
' failure, raises ItemsDenied and then clears and hides the dialog. Cancel asks first when there
' are unsaved edits, and a Yes answer goes through the same save path.
Imports System.Windows
Imports Tormevo.Model
Public Class RoleApprovalDenial
    Inherits ViewModelBase

    ''' <summary>
    ''' Backing store for Reason and DeniedItems; the save path reads its data from here.
    ''' </summary>
    Private m_RoleApprovalDenialModel As Model.RoleApprovalDenial
    Private m_IsActive As Boolean
    Public Event ItemsDenied()

#Region " Constructors "
    Public Sub New()
        MyBase.New()
        m_IsActive = False
        m_RoleApprovalDenialModel = New Model.RoleApprovalDenial()
        Me.PageIsDirty = False
    End Sub
#End Region

#Region " public Properties "

    Public Property IsActive As Boolean
        Get
            Return m_IsActive
        End Get
        Set(value As Boolean)
            m_IsActive = value
            RaisePropertyChanged("IsActive")
            ' Any assignment marks the page dirty, including the resets done after a save or a
            ' cancel.
            Me.PageIsDirty = True
        End Set
    End Property

    Public Property Reason As String
        Get
            Return m_RoleApprovalDenialModel.Reason
        End Get
        Set(value As String)
            m_RoleApprovalDenialModel.Reason = value
            RaisePropertyChanged("Reason")
            Me.PageIsDirty = True
        End Set
    End Property

    Property DeniedItems As IList(Of AppUserAppRoleClinicApproval)
        Get
            Return m_RoleApprovalDenialModel.DeniedItems
        End Get
        Set(value As IList(Of AppUserAppRoleClinicApproval))
            m_RoleApprovalDenialModel.DeniedItems = value
            RaisePropertyChanged("DeniedItems")
            Me.PageIsDirty = True
        End Set
    End Property

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            ' A new command is built on every read, so bindings get a fresh instance each time.
            Return New RelayCommand(AddressOf OnOKActivated)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelActivated)
        End Get
    End Property

#End Region

    Protected Overridable Sub OnOKActivated(ByVal Value As Object)
        ' Failures whose message is "Unknown" are skipped, so they produce no status or validation
        ' message.
        Dim _UpdateRecordStatusMessages As IList(Of UpdateRecordStatusMessage) = Me.m_RoleApprovalDenialModel.UpdateDeniedItems()
        For Each _row In (From _res In _UpdateRecordStatusMessages Where _res.Success = False AndAlso _res.StatusMessage <> "Unknown")
            Me.PostStatusMessage(_row.StatusMessage)
            Me.AddValidationError("DeniedItems", _row.StatusMessageDetails, MessageType.Erratum)
        Next
        ' Raised even when some items failed, after their errors have been recorded.
        RaiseEvent ItemsDenied()
        ' Resetting through the setters leaves PageIsDirty True afterwards.
        Me.Reason = String.Empty
        Me.IsActive = False
    End Sub

    Protected Overridable Sub OnCancelActivated(ByVal Value As Object)
        If Me.PageIsDirty = True Then
            Me.ShowMessageBox(StringTable.GeneralCancelMessage,
                              "Save Changes?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirm,
                              False)
        Else
            ' The Reason and IsActive setters below set PageIsDirty back to True.
            Me.PageIsDirty = False
            Me.Reason = String.Empty
            Me.IsActive = False
        End If
    End Sub

    Private Sub OnCancelConfirm(e As MessageBoxButtonPressedEventArgs)
        ' Yes saves, No discards the edits, and Cancel leaves the dialog open and unchanged.
        If e.Result = MessageBoxResult.Yes Then
            OnOKActivated(Nothing)
        ElseIf e.Result = MessageBoxResult.No Then
            Me.PageIsDirty = False
            Me.Reason = String.Empty
            Me.IsActive = False
        Else
            'Just come back and end it nice
        End If

    End Sub

End Class
