' View model for a popup that ends a vendor's current high-risk status and requires a removal
' comment. The constructor looks up the vendor's current high-risk records and keeps the first
' one. If there are none, it shows an informational message whose OK routes through the cancel
' path. Saving marks the record as expired now, stores the comment and the modifier, persists the
' record, and resets high-risk state on the vendor and on VendorShell. Save and cancel both close
' by setting ShowPopup to False, which raises PopupClosed before their own button event.
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Clinic.ViewModel.VendorShell
Imports Tormevo.Model.MonthsOfTYear

Public Class HighRiskRemoval
    Inherits ViewModelBase


#Region " Class Members "

    ''' <summary>
    ''' This value is copied to VendorShell.NotifyVendor only after a successful save, and only when
    ''' it is True.
    ''' </summary>
    Private m_NotifyVendor As Boolean = False
    Private m_ShowPopup As Boolean
    Private m_Comments As String

    Private m_Vendor As Model.Vendor
    ''' <summary>
    ''' Holds the first record from the constructor lookup, and stays Nothing when the vendor has no
    ''' current high risk.
    ''' </summary>
    Private m_CurrentHighRisk As Model.VendorHighRisk

    Private m_CommunicationIndividualPopup As VendorCommunicationIndividualPopup

    Public Event PopupClosed()

#End Region

#Region " Public Properties "

    Public Property CommunicationIndividualPopup() As VendorCommunicationIndividualPopup
        Get
            Return m_CommunicationIndividualPopup
        End Get
        Set(ByVal value As VendorCommunicationIndividualPopup)
            m_CommunicationIndividualPopup = value
            RaisePropertyChanged("CommunicationIndividualPopup")
        End Set
    End Property

    Public Property NotifyVendor() As Boolean
        Get
            Return m_NotifyVendor
        End Get
        Set(ByVal value As Boolean)
            m_NotifyVendor = value
            RaisePropertyChanged("NotifyVendor")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            If Not value Then
                RaiseEvent PopupClosed()
            End If
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property Comments As String
        Get
            Return m_Comments
        End Get
        Set(value As String)
            m_Comments = value
            ' Any edit to the comment marks the page dirty, which makes Cancel ask for
            ' confirmation.
            Me.PageIsDirty = True
            RaisePropertyChanged("Comments")
        End Set
    End Property


#End Region

#Region " Ctor "

    Public Sub New(ByRef _Vendor As Model.Vendor)

        m_Vendor = _Vendor
        CheckForCurrentHighRiskStatus(m_Vendor.ID)
        HelpLink = Help.Remove_High_Risk

    End Sub

#End Region

#Region " Events "

    Public Event SaveButtonPressed()

    Public Event CancelButtonPressed()

#End Region

#Region " Commands "

    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            ' A new command is built on each read, and it can execute only when the user has
            ' update access for vendor activity.
            Return New RelayCommand(AddressOf OnSaveSettings, Function(o) SecurityManager.HasUpdateAccess(UserActivity.Vendor))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ' Save Command 
    Private Sub OnSaveSettings(ByVal NavigateTo As Object)

        ' Errors are cleared first so that ValidateCheck's error count reflects only this attempt.
        ClearAllValidationErrors()
        If ValidateCheck() Then
            ' First Update the Attribute, then Update the Vendor object to reflect the changes made to the Vendor object
            RemoveHighRisk(m_CurrentHighRisk)
            PostStatusMessage(String.Format(StringTable.Vendor.InformationalMessages.SaveSuccess, "Current high risk"))

            PageIsDirty = False
            If NotifyVendor Then
                VendorShell.NotifyVendor = True
            End If
            VendorShell.ResetHighRisk()
        Else
            ' On failure the summary is shown, the popup stays open and no events are raised.
            IsValidationErrorSummaryVisible = True
            Exit Sub
        End If
        ' The popup closes only after the record and the shell are updated, so PopupClosed and
        ' SaveButtonPressed fire after the removal is stored.
        ShowPopup = False
        RaiseEvent SaveButtonPressed()

    End Sub


    Private Sub OnPrintVerificationClosed()
        ShowPopup = False
        RaiseEvent SaveButtonPressed()
    End Sub

    ' Cancel Command
    Private Sub OnCancel(ByVal NavigateTo As Object)

        ' A clean or read-only page skips the prompt and behaves as if No were chosen.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage,
               "Confirm Save",
               MessageBoxButton.YesNoCancel,
               MessageBoxImage.Exclamation,
               AddressOf OnCancelConfirmation,
               False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)

        ' Yes saves the record, and the popup stays open if validation fails. No discards the
        ' changes and closes. Any other result, such as Cancel, leaves the popup as it is.
        If Param.Result = MessageBoxResult.Yes Then
            OnSaveSettings(Nothing)
        Else
            If Param.Result = MessageBoxResult.No Then
                ClearAllValidationErrors()
                PageIsDirty = False
                ShowPopup = False
                RaiseEvent CancelButtonPressed()
            End If
        End If
    End Sub

#End Region

#Region "Functions"

    Private Sub CheckForCurrentHighRiskStatus(ByVal VendorID As Integer)

        Dim CurrentHighRisks As List(Of Model.VendorHighRisk) = Model.VendorHighRisk.GetCurrentHighRisksByVendor(VendorID)
        If CurrentHighRisks.Count = 0 Then
            ' The callback is OnCancel, so a page with nothing typed yet closes through the No
            ' path and raises CancelButtonPressed.
            ShowMessageBox("This Vendor does not currently have High Risk status set.  This window will close.", "Not Currently High Risk", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf Me.OnCancel, False)
        Else
            m_CurrentHighRisk = CurrentHighRisks(0)
        End If

    End Sub

    Private Sub RemoveHighRisk(CurrentHighRisk As Model.VendorHighRisk)

        With CurrentHighRisk
            .ExpirationDate = Model.TormevoDateTime.Now
            .RemovalComment = m_Comments
            .LastModifiedDate = Model.TormevoDateTime.Now
            .LastModifiedByAppUserID = Model.AppUser.LoggedInUser.ID
        End With
        With Model.VendorHighRisk.InsertOrUpdateHighRisk(CurrentHighRisk)
        End With

        ' Refreshes the high-risk state of the vendor object that was passed to the constructor,
        ' after the record has been saved.
        m_Vendor.ResetHighRisk()

    End Sub

    Private Function ValidateCheck() As Boolean

        If String.IsNullOrEmpty(m_Comments) Then
            AddValidationError("Comments", StringTable.Vendor.ValidationErrorMessages.CommentsRequired, MessageType.Erratum)
            ' Raised so the bound comment field shows its new validation error.
            RaisePropertyChanged("Comments")
        End If

        If ValidationErrors.Count = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region


End Class
