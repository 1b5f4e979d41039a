' Loads the current clinic's call-list entries, filtered by first name, last name and status, and
' turns each into a WaitingIndividual row for display. It also exposes commands to reload, queue a
' notification, remove an entry and navigate back. Notify asks for confirmation and passes the
' entry ID through the message box to OnNotify. Remove opens a WaitListRemove popup whose Remove
' event leads to OnRemove. Both handlers call the model first, then change the shared
' m_WaitingIndividuals list in place and call RefreshProperties so the view rebinds.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Tormevo.Clinic.ViewModel.StringTable

Public Class CallList
    Inherits ViewModelBase

#Region " Definitions "

    ''' <summary>
    ''' Display row built from a Model.CallList entry. Values are copied once in the constructor,
    ''' and the clinic and local agency names are resolved by ID lookups.
    ''' </summary>
    Public Class WaitingIndividual
        ''' <summary>
        ''' LastNotificationDate returns this text in place of a date whenever NotificationQueued is
        ''' true.
        ''' </summary>
        Private Const CommunicationQueuedText As String = "Queued"

#Region " Constructors "

        Public Sub New(ByVal waiter As Model.CallList)
            NotificationQueued = False

            ID = waiter.ID
            IndividualID = waiter.IndividualID
            CertificationID = waiter.CertificationID
            Name = waiter.IndividualName
            WaitingListDate = waiter.CallListAddDate

            ' When the source has no category or no age, Category stays Nothing and Age stays 0.
            If waiter.WicCategory IsNot Nothing Then Category = waiter.WicCategory.Name
            If waiter.Age.HasValue Then Age = waiter.Age.Value

            Voc = waiter.IsVOC
            ParentGuardian = waiter.ParentGuardianName
            Address = waiter.Address
            Phone = Framework.Formatting.US.FormatPhoneNumber(waiter.Phone)
            Email = waiter.Email

            NotificationQueued = waiter.IsNotificationQueued
            NotificationSentDate = waiter.LastNotificationDate

            ' Builds a list of the channels used for the last notification. Mail and email give
            ' "Mail, Email", and phone alone gives "Phone, ", which TrimEnd cuts to "Phone". No
            ' channels give an empty string. The capacity of 18 exactly fits "Mail, Phone, Email".
            Dim sb As New System.Text.StringBuilder(18)
            If waiter.LastNotificationIsMail.HasValue AndAlso waiter.LastNotificationIsMail.Value Then sb.Append("Mail, ")
            If waiter.LastNotificationIsPhone.HasValue AndAlso waiter.LastNotificationIsPhone.Value Then sb.Append("Phone, ")
            If waiter.LastNotificationIsEmail.HasValue AndAlso waiter.LastNotificationIsEmail.Value Then sb.Append("Email")
            LastNotificationType = sb.ToString.TrimEnd(" "c, ","c)

            ' The removal reason name is read only when a removal reason ID is present.
            If waiter.lkWaitListRemovalReasonID.HasValue Then RemovalReason = waiter.RemovalReason.Name
            RemovalDate = waiter.RemovalDate


            ' SingleOrDefault throws if more than one clinic matches and returns Nothing if none
            ' does. With no clinic found, both Clinic and LocalAgency stay Nothing.
            Dim _clinic = Model.Clinic.GetAllClinics(False).SingleOrDefault(Function(e) e.ID = waiter.ClinicID)
            If _clinic IsNot Nothing Then
                Me.Clinic = _clinic.DisplayName
                Dim _localAgency = Model.LocalAgency.GetAllLocalAgencies.SingleOrDefault(Function(e) e.ID = _clinic.LocalAgencyID)
                If _localAgency IsNot Nothing Then Me.LocalAgency = _localAgency.DisplayName
            End If
        End Sub

#End Region


#Region " Properties "

        ''' <summary>
        ''' Reaches the view only as the formatted text of LastNotificationDate.
        ''' </summary>
        Private Property NotificationSentDate As DateTime?
        ''' <summary>
        ''' Set by the containing view model after it queues a notification for this row.
        ''' </summary>
        Protected Friend Property NotificationQueued As Boolean

        Public Property ID As Integer

        Public Property IndividualID As Integer
        Public Property CertificationID As Integer?

        Public Property Name As String

        Public Property WaitingListDate As DateTime
        Public Property Category As String
        Public Property Age As Integer
        Public Property Voc As Boolean
        Public Property ParentGuardian As String
        Public Property Address As String
        Public Property Phone As String
        Public Property Email As String
        Public Property LocalAgency As String
        Public Property Clinic As String

        Public Property LastNotificationType As String

        ''' <summary>
        ''' Get the number of days this individual has been waiting.  If this individual has a Removal
        ''' date, that date is used.  If not, today is used.
        ''' </summary>
        ''' <value>
        ''' A number of days as an integer value.
        ''' </value>
        ''' <remarks>
        ''' The reported number of days could potentially be off by one depending on the time of day
        ''' and whether the individual had a removal date (only removal dates are time-sensitive).
        ''' </remarks>
        Public ReadOnly Property DaysWaiting As Integer
            Get
                ' Today has its time removed, but RemovalDate and WaitingListDate keep their
                ' times, and TimeSpan.Days drops any partial day. An entry added at midnight with
                ' a removal nine and a half days later reports 9.
                Return ((If(Me.RemovalDate Is Nothing, Model.TormevoDate.Today.Date, Me.RemovalDate.Value)) - WaitingListDate).Days
            End Get
        End Property

        ''' <summary>
        ''' A queued notification takes precedence. Otherwise the value is the sent date as
        ''' MM/dd/yyyy, or an empty string if nothing has been sent.
        ''' </summary>
        Public ReadOnly Property LastNotificationDate As String
            Get
                If NotificationQueued Then
                    Return CommunicationQueuedText
                Else
                    Return If(NotificationSentDate Is Nothing, String.Empty, NotificationSentDate.Value.ToString("MM/dd/yyyy"))
                End If
            End Get
        End Property

        Public Property RemovalReason As String
        Public Property RemovalDate As Date?

#End Region

    End Class

#End Region

#Region " Musings "
    ''' <summary>
    ''' RefreshCalltList replaces this list whole, while OnNotify and OnRemove change it in place.
    ''' </summary>
    Private m_WaitingIndividuals As List(Of WaitingIndividual)
    Public ReadOnly Property WaitingIndividuals As ReadOnlyCollection(Of WaitingIndividual)
        Get
            ' Each read returns a new wrapper over the same list, so the view sees a new instance
            ' after each change notification.
            Return New ReadOnlyCollection(Of WaitingIndividual)(m_WaitingIndividuals)
        End Get
    End Property
    Private m_WaitListRemovePopup As WaitListRemove
    Public Property WaitListRemovePopup As WaitListRemove
        Get
            Return m_WaitListRemovePopup
        End Get
        Private Set(value As WaitListRemove)
            ' Raising the change lets the view show or hide the popup as it is assigned or
            ' cleared.
            m_WaitListRemovePopup = value
            RaisePropertyChanged("WaitListRemovePopup")
        End Set
    End Property
#End Region

    Public Sub New()
        ' The status must be set before loading, because RefreshCalltList passes it to the query.
        ' The name filters start as Nothing.
        SelectedCallListStatus = Model.CallList.CallListStatus.CURRENT
        RefreshCalltList()
        HelpLink = ViewModel.Help.Caseload_Restriction_List
    End Sub

    Public ReadOnly Property CallListStatuses As Array
        Get
            ' Every CallListStatus value, for the status selector.
            Return System.Enum.GetValues(GetType(Model.CallList.CallListStatus))
        End Get
    End Property
    ''' <summary>
    ''' Changing these does not reload the list; FilterCommand does that.
    ''' </summary>
    Public Property SelectedCallListStatus As Model.CallList.CallListStatus
    Public Property FilterFirstName As String
    Public Property FilterLastName As String

    Private Sub RefreshCalltList()
        Dim callLists = Model.CallList.GetAllWithExtendedProperties(Model.Clinic.Current.ID, FilterFirstName, FilterLastName, SelectedCallListStatus)
        ' Entries flagged VOC come first, and within each group the most recently added entries
        ' come first.
        callLists = (From _cl In callLists Select _cl Order By (_cl.IsVOC) Descending, (_cl.CallListAddDate) Descending).ToList
        m_WaitingIndividuals = New List(Of WaitingIndividual)
        For Each callList In callLists
            m_WaitingIndividuals.Add(New WaitingIndividual(callList))
        Next
        RefreshProperties()
    End Sub

    Private Sub RefreshProperties()
        ' DisplayButtons and DisplayRemovalReason depend on SelectedCallListStatus, so they are
        ' raised together with the list.
        RaisePropertyChanged("WaitingIndividuals", "DisplayButtons", "DisplayRemovalReason")
    End Sub

    Private Sub Notify(callListID As Integer)

        ' If no row matches, nothing happens; if the ID appears more than once, SingleOrDefault
        ' throws.
        Dim waiter As WaitingIndividual = WaitingIndividuals.Where(Function(e) e.ID = callListID).SingleOrDefault
        If waiter IsNot Nothing Then
            If waiter.NotificationQueued = False Then
                ' The entry ID is passed to the message box and comes back as args.PassedParameter
                ' in OnNotify.
                ShowMessageBox(String.Format(StringTable.CaseLoad.WaitList.InformationalMessages.ConfirmNotification, waiter.Name),
                               "Confirm Notification",
                               MessageBoxButton.YesNo, MessageBoxImage.Question, callListID,
                                AddressOf OnNotify, True, False)
            Else
                ' An already queued row gets an informational OK box with no handler attached.
                ShowMessageBox(String.Format(StringTable.CaseLoad.WaitList.InformationalMessages.AlreadyNotified, waiter.Name), "Already Queued",
                               MessageBoxButton.OK, MessageBoxImage.Information, CType(Nothing, MessageBoxVM.AButtonPressedEventHandler), True)
            End If
        End If

    End Sub


    Private Sub OnNotify(args As MessageBoxButtonPressedEventArgs)
        If args.Result = MessageBoxResult.Yes Then
            Dim callListID = CType(args.PassedParameter, Integer)
            ' The model is called first, and the local row is updated afterward. Single throws if
            ' the row is no longer in the list.
            Model.CallList.NotifyForAppointment(callListID)
            Dim waiter As WaitingIndividual = (From wi As WaitingIndividual In m_WaitingIndividuals Select wi Where wi.ID = callListID).Single
            waiter.NotificationQueued = True
            ' Clearing the type matches the "Queued" text that LastNotificationDate now shows.
            waiter.LastNotificationType = Nothing
            RefreshProperties()
        End If
    End Sub

    Private Sub Remove(callListID As Integer)
        Dim waiter = WaitingIndividuals.Where(Function(e) e.ID = callListID).SingleOrDefault
        If waiter IsNot Nothing Then
            ' A new popup is created on each call, and OnRemove is subscribed to its Remove event
            ' so it runs when the user confirms.
            WaitListRemovePopup = New WaitListRemove(callListID, waiter.Name, (False)) With {.ShowPopup = True}
            AddHandler WaitListRemovePopup.Remove, AddressOf OnRemove
        End If
    End Sub

    Private Sub OnRemove(callListID As Integer, reason As Model.Lookup.WaitListRemovalReason)
        ' With no reason chosen, nothing is removed and the popup stays assigned.
        If reason IsNot Nothing Then
            ' The logged-in user's ID is recorded with the removal. The row is then dropped from
            ' the local list instead of reloading the whole list.
            Model.CallList.Remove(callListID, Model.AppUser.LoggedInUser.ID, reason.ID)
            m_WaitingIndividuals.Remove(m_WaitingIndividuals.Where(Function(e) e.ID = callListID).Single)
            RefreshProperties()
            ' Clearing the popup raises a change, which lets the view close it.
            WaitListRemovePopup = Nothing
        End If
    End Sub

    Private Sub Cancel()
        ' Publishes the back-navigation event with no payload.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#Region "Commands"

    Public ReadOnly Property FilterCommand As System.Windows.Input.ICommand
        Get
            ' Every read of this property builds a new RelayCommand.
            Return New RelayCommand(Sub(o)
                                        RefreshCalltList()
                                    End Sub)
        End Get
    End Property


    Public ReadOnly Property NotifyCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(o)
                                        ' The command parameter must convert to the integer
                                        ' call-list ID.
                                        Notify(CInt(o))
                                    End Sub,
                                    Function(a) Not PageIsReadOnly)

        End Get
    End Property

    Public ReadOnly Property RemoveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(o)
                                        Remove(CInt(o))
                                    End Sub,
                                    Function(a) Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(o)
                                        Cancel()
                                    End Sub)
        End Get
    End Property

    Public ReadOnly Property DisplayButtons As Boolean
        Get
            ' Notify and Remove buttons are shown only for the CURRENT status. Views read this
            ' after RefreshProperties, so it follows the status of the last load.
            Return SelectedCallListStatus = Model.CallList.CallListStatus.CURRENT
        End Get
    End Property

    Public ReadOnly Property DisplayRemovalReason As Boolean
        Get
            ' The removal reason column applies only to entries with the INACTIVE status.
            Return SelectedCallListStatus = Model.CallList.CallListStatus.INACTIVE
        End Get
    End Property

#End Region

End Class
