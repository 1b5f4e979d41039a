' Wraps one referral contact detail model for editing in a popup and a lighter history row. Most
' setters write through to the wrapped model, raise change notifications and mark the page dirty,
' so the constructors reset PageIsDirty last. The comment thread view model is built lazily, and
' its add, edit and delete events feed the same dirty flag. Save raises OKCommand for the
' container only when the form is valid. Cancel either asks for confirmation or closes the popup
' at once.
Imports Tormevo.Model
Imports Tormevo.Utility
Public Class ReferralContactDetail
    Inherits ViewModelBase

#Region "Properties"
    ''' <summary>
    ''' The wrapped model; Organization, NotificationDate, ReferralResult and ReferralRefusedReason
    ''' read or write it, so it must be assigned before any of them are used.
    ''' </summary>
    Private m_ReferralContactDetail As Tormevo.Model.ReferralContactDetail
    Private m_ReferralResult As Lookup.ReferralResult
    Private m_ReferralRefusedReason As Lookup.ReferralRefusedReason
    Private m_FollowUpDate As Date?
    Private m_FollowUpResult As String
    ''' <summary>
    ''' Read only when ThreadedCommentsVM is first built, so it must be set before that property is
    ''' read.
    ''' </summary>
    Private m_CommentThreadID As Int32?
    Private m_ShortComment As String
    Private m_ID As Integer
    Private m_ShowPopUp As Boolean
    Private m_ReferralContact As Tormevo.Model.ReferralContact
    Private m_ThreadedCommentsVM As ThreadedComments
    Public Property IsValidationOn As Boolean

    ''' <summary>
    ''' Replacing the model does not refresh the cached lookup, follow-up or ID fields, and it does
    ''' not mark the page dirty.
    ''' </summary>
    Public Property ReferralContactDetail() As Tormevo.Model.ReferralContactDetail
        Get
            Return m_ReferralContactDetail
        End Get
        Set(ByVal value As Tormevo.Model.ReferralContactDetail)
            m_ReferralContactDetail = value
            RaisePropertyChanged("ReferralContactDetail")
        End Set
    End Property

    Public Property Organization() As Organization
        Get
            Return m_ReferralContactDetail.Organization
        End Get
        Set(ByVal value As Organization)
            m_ReferralContactDetail.Organization = value
            RaisePropertyChanged("Organization")
        End Set
    End Property

    Public Property ReferralResult() As Lookup.ReferralResult
        Get
            Return m_ReferralResult
        End Get
        Set(ByVal value As Lookup.ReferralResult)
            m_ReferralResult = value
            ' Keeps the lookup wrapper for binding and pushes its underlying model value into the
            ' detail; a Nothing selection clears the model value too.
            m_ReferralContactDetail.ReferralResult = If(value Is Nothing, Nothing, value.ReferralResultModel)
            RaisePropertyChanged("ReferralResult")
            PageIsDirty = True
        End Set
    End Property

    Public Property ReferralRefusedReason() As Lookup.ReferralRefusedReason
        Get
            Return m_ReferralRefusedReason
        End Get
        Set(ByVal value As Lookup.ReferralRefusedReason)
            m_ReferralRefusedReason = value
            ' Same pairing as ReferralResult: the wrapper stays here and the model gets its inner
            ' value or Nothing.
            m_ReferralContactDetail.ReferralRefusedReason = If(value Is Nothing, Nothing, value.ReferralRefusedReasonModel)
            RaisePropertyChanged("ReferralRefusedReason")
            PageIsDirty = True
        End Set
    End Property

    Public Property NotificationDate() As String
        Get
            ' Read back as MM/dd/yyyy in the invariant culture and parsed in that form first.
            ' Other text that CDate cannot parse throws InvalidCastException, and the model
            ' keeps its old date.
            Return m_ReferralContactDetail.NotificationDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End Get
        Set(ByVal value As String)
            ' Tries the exact invariant form first; any text that fails it falls to CDate, which
            ' follows the current culture's date rules.
            Dim parsed As Date
            If Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture,
                                  System.Globalization.DateTimeStyles.None, parsed) Then
                m_ReferralContactDetail.NotificationDate = parsed
            Else
                m_ReferralContactDetail.NotificationDate = CDate(value)
            End If
            RaisePropertyChanged("NotificationDate")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Follow-up values live only in this view model's fields; neither setter writes them to the
    ''' wrapped model.
    ''' </summary>
    Public Property FollowUpDate() As Date?
        Get
            Return m_FollowUpDate
        End Get
        Set(value As Date?)
            m_FollowUpDate = value
            RaisePropertyChanged("FollowUpDate")
            PageIsDirty = True
        End Set
    End Property
    Public Property FollowUpResult() As String
        Get
            Return m_FollowUpResult
        End Get
        Set(value As String)
            ' Whether or not the text changed, the setter ends by marking the page dirty.
            If m_FollowUpResult <> value Then
                PageIsDirty = True
            End If
            m_FollowUpResult = value
            RaisePropertyChanged("FollowUpResult")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' ID is copied from the model for display and does not mark the page dirty.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopUp
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopUp = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base HelpLink, so callers typed as this class get the referral program help
    ''' entry.
    ''' </summary>
    Public Shadows ReadOnly Property HelpLink As String
        Get
            Return Help.Referral_Program
        End Get
    End Property
    Public Property ReferralContact() As Tormevo.Model.ReferralContact
        Get
            Return m_ReferralContact
        End Get
        Set(ByVal value As Tormevo.Model.ReferralContact)
            m_ReferralContact = value
        End Set
    End Property
    ''' <summary>
    ''' The refused-reason choices come from the shared configuration list and are re-read on every
    ''' get.
    ''' </summary>
    Public ReadOnly Property ReferralRefusedReasons As IList(Of Lookup.ReferralRefusedReason)
        Get
            Return ConfigurationVM.ReferralRefusedReason
        End Get
    End Property

    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            ' Created once; later reads return the same instance with its handlers already
            ' attached.
            If m_ThreadedCommentsVM Is Nothing Then
                If m_CommentThreadID.HasValue Then
                    'If we have a comment thread create a threadedcomments with that thread
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = m_CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If

                ' All three comment events go to one handler, so any comment change can make this
                ' page dirty.
                AddHandler m_ThreadedCommentsVM.CommentAdded,
                    AddressOf NotifyThreadedCommentsUpdated

                AddHandler m_ThreadedCommentsVM.CommentEdited,
                    AddressOf NotifyThreadedCommentsUpdated

                AddHandler m_ThreadedCommentsVM.CommentDeleted,
                    AddressOf NotifyThreadedCommentsUpdated

            End If

            Return m_ThreadedCommentsVM
        End Get
    End Property

    'Tells the parent whether or not the comments have been changed
    'Allow user to save details if comments change without having to change something
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        ' Only raises this page's flag when the comments view model reports itself dirty; it never
        ' clears it.
        If m_ThreadedCommentsVM IsNot Nothing Then
            If m_ThreadedCommentsVM.PageIsDirty Then
                PageIsDirty = True
            End If
        End If
    End Sub
#End Region

#Region "New and Existing Referral Contact Details"

    Public Sub New()
        ' The model is assigned first because the NotificationDate and ReferralResult setters
        ' write into it.
        ReferralContactDetail = New Tormevo.Model.ReferralContactDetail()
        NotificationDate = Tormevo.Model.TormevoDateTime.ToString()
        ' Defaults to the first configured referral result; an empty configuration list leaves it
        ' Nothing, which also clears the model value.
        ReferralResult = (From _ReferalResult In ConfigurationVM.ReferralResult Select _ReferalResult).FirstOrDefault()
        ' Preceding setters marked the page dirty, so it is reset for a fresh, untouched form.
        PageIsDirty = False
        ListenforErrorChanges = True
    End Sub


    ''' <summary>
    ''' Create a ViewModel wrapper around an existing Referral Contact Model
    ''' </summary>
    ''' <param name="ObjReferralContactDetail"></param>
    ''' <remarks></remarks>
    Public Sub New(ObjReferralContactDetail As Model.ReferralContactDetail, ReferralContactModel As Tormevo.Model.ReferralContact)
        ' The model must be in place before the property setters below run, since they write
        ' through to it.
        ReferralContactDetail = ObjReferralContactDetail
        ReferralContact = ReferralContactModel
        ' ToString uses the current culture, so the setter's exact MM/dd/yyyy parse may miss and
        ' CDate then parses it instead.
        NotificationDate = ObjReferralContactDetail.NotificationDate.ToString()
        ReferralResult = New Lookup.ReferralResult(ObjReferralContactDetail.ReferralResult)
        ' A new wrapper is always built here, so ReferralRefusedReason is never Nothing after this
        ' constructor, even when the model has no refused reason.
        ReferralRefusedReason = New Lookup.ReferralRefusedReason(ObjReferralContactDetail.ReferralRefusedReason)
        FollowUpDate = ObjReferralContactDetail.FollowUpDate
        FollowUpResult = ObjReferralContactDetail.FollowUpResult
        ' Set on the field and not through a property, so the comments view model is not created
        ' yet; its first read will use this thread ID.
        m_CommentThreadID = ObjReferralContactDetail.CommentThreadID
        ID = ObjReferralContactDetail.ID
        Organization = ObjReferralContactDetail.Organization
        ' Clears the dirty flag raised by the setters above, so loading an existing record does
        ' not prompt to save.
        PageIsDirty = False
    End Sub
#End Region

#Region "Commands"
    '''<summary>
    ''' Occurs when the user clicks on the agency popup ok button
    '''</summary>
    Public Event OKCommand()


    ''' <summary>
    ''' Call when OKCommand is invoked.  
    ''' </summary>
    ''' <param name="param"></param>
    ''' <remarks></remarks>
    Private Sub OnOk(ByVal param As Object)
        ' The validity check gates both hiding the error summary and raising OKCommand; when the
        ' form is invalid, neither happens.
        If Me.IsValid Then
            IsValidationErrorSummaryVisible = False
        End If

        'Only raise event if the form is valid.
        If Me.IsValid Then
            'Raise our OKCommand event so our container knows the user pressed OK
            RaiseEvent OKCommand()
        End If
    End Sub

    ''' <summary>
    ''' A new RelayCommand is returned on each read; OnMessageBoxClosed runs it directly to reuse
    ''' the OK path.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnOk)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnReferralHistoryCancel)
        End Get
    End Property

    Private Sub OnReferralHistoryCancel(ByVal NavigateTo As Object)
        ' The confirmation prompt appears only for unsaved changes on an editable page; otherwise
        ' the No path closes the popup without saving.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save",
                           MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation,
                           New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnMessageBoxClosed),
                            False)
        Else
            'Force a call to something equivalent to the yes/no button press.
            OnMessageBoxClosed(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If

    End Sub

    ''' <summary>
    ''' Handles the action the user takes on the generic message box
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnMessageBoxClosed(ByVal e As MessageBoxButtonPressedEventArgs)

        ' Yes runs the same path as the OK button. The popup closes only if validation passed, so
        ' an invalid form stays open with its errors.
        If e.Result = MessageBoxResult.Yes Then
            BPSaveCommand.Execute(Nothing)
            If IsValid Then
                PageIsDirty = False
                ShowPopup = False
            End If
        ElseIf e.Result = MessageBoxResult.No Then
            'If No selected close the pup and don't save the page.
            PageIsDirty = False
            ' Cancel matches neither branch, so the popup stays open and the dirty flag is kept.
            ShowPopup = False
        End If
    End Sub

#End Region
#Region "Validation"
    ''' <summary>
    ''' Checks cross-field rules for the property named; each failure adds an erratum, shows the
    ''' error summary and re-raises both related properties so their bindings refresh.
    ''' </summary>
    Private Sub ValidateReferralFollowUP(ByVal propertyName As String)
        If String.Equals(propertyName, "ReferralResult") Then
            ' A refused reason is accepted only when the result is named "Not Kept"; any other
            ' result with a reason is an error.
            If (ReferralRefusedReason IsNot Nothing AndAlso (ReferralResult.Name <> "Not Kept")) Then
                AddValidationError(propertyName, "Please Valued the Referral result Must be Not Kept", MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
                RaisePropertyChanged("ReferralResult")
                RaisePropertyChanged("ReferralRefusedReason")
            End If

        End If
        If (String.Equals(propertyName, "FollowUpResult")) OrElse (String.Equals(propertyName, "FollowUpDate")) Then
            ' Any follow-up date or text counts, including empty text, because only Nothing skips
            ' the check.
            If FollowUpDate IsNot Nothing OrElse FollowUpResult IsNot Nothing Then
                ' A result named "Referred" does not accept follow-up data, and the error is
                ' reported against FollowUpResult.
                If (ReferralResult.Name = "Referred") Then
                    AddValidationError("FollowUpResult", "Please Enter Valid Referral Result", MessageType.Erratum)
                    IsValidationErrorSummaryVisible = True
                    RaisePropertyChanged("FollowUpDate")
                    RaisePropertyChanged("FollowUpResult")
                End If

            End If
        End If

    End Sub
#End Region

End Class
''' <summary>
''' A read-only snapshot of one detail model for the referral history, copying its contact,
''' organization, result and notification date into fields.
''' </summary>
Public Class ReferralContactHistoryVM
    Inherits ViewModelBase
    Private m_ReferralContact As Tormevo.Model.ReferralContact
    Private m_Organization As Model.Organization
    Private m_ReferralResult As Lookup.ReferralResult
    Private m_NotificationDate As DateTime

    Private m_ReferralRefusedReason As Lookup.ReferralRefusedReason

    ''' <summary>
    ''' The values are copied once here; later changes to the model do not show in this view model.
    ''' </summary>
    Public Sub New(ByVal referralcontactDetail As Tormevo.Model.ReferralContactDetail)
        m_ReferralContact = referralcontactDetail.ReferralContact
        m_Organization = referralcontactDetail.Organization
        m_ReferralResult = New Lookup.ReferralResult(referralcontactDetail.ReferralResult)
        m_NotificationDate = referralcontactDetail.NotificationDate

        ListenforErrorChanges = True
    End Sub
End Class
