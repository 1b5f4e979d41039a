' Lists every current clinic checkout so a user can tick some and force them back in, and shows an
' offline notice instead when the client is not connected directly to the online server. Each
' ForcedCheckInClinicGridItem wraps one Model.Checkout and flattens its creator, date, machine and
' clinic names into display strings. The connect command stamps the ticked checkouts, sends them
' to Model.Checkout.ForceCheckIn as one batch and then reloads the list from the model. The cancel
' command only publishes a navigate-back event.
Imports Tormevo.Framework

''' <summary>
''' Provides functionality for forcing a clinic to be checked back in.
''' </summary>
Public Class ForcedCheckIn
    Inherits ViewModelBase

#Region " Properties "

#Region " ErrorMessage "

    Private _ErrorMessage As String

    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal value As String)
            _ErrorMessage = value
            RaisePropertyChanged("ErrorMessage")
        End Set
    End Property

#End Region

#Region " IsOfflineShowStackPanel "

    ''' <summary>
    ''' Set only in Initialize's offline branch and never cleared, so once true the page stays in
    ''' its offline layout; the property has no setter, so the code that sets the field must raise
    ''' its change notice itself.
    ''' </summary>
    Private _IsOfflineShowStackPanel As Boolean
    Public ReadOnly Property IsOfflineShowStackPanel As Boolean
        Get
            Return Me._IsOfflineShowStackPanel
        End Get
    End Property

#End Region

#Region " ClinicList "

    Private _ClinicList As New ObjectModel.ObservableCollection(Of ForcedCheckInClinicGridItem)

    Public Property ClinicList As ObjectModel.ObservableCollection(Of ForcedCheckInClinicGridItem)
        Get
            Return Me._ClinicList
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of ForcedCheckInClinicGridItem))
            Me._ClinicList = value
            ' Raises the derived flags too, since IsCheckInEnabled depends on the list and the
            ' grid and panel flags are re-read whenever the list is swapped, for example when it
            ' is set to Nothing in the offline branch.
            RaisePropertyChanged("ClinicList", "IsCheckInEnabled", "IsOfflineShowStackPanel", "IsShowGrid")
        End Set
    End Property

#End Region

#Region " IsCheckInEnabled "

    Public ReadOnly Property IsCheckInEnabled As Boolean
        Get
            ' False both when the list is Nothing (offline branch) and when no checkouts exist, so
            ' the check-in button is disabled in either case.
            If Me.ClinicList IsNot Nothing AndAlso Me.ClinicList.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

#End Region

#Region " IsShowGrid As Boolean "

    Public ReadOnly Property IsShowGrid As Boolean
        Get
            Return Not IsOfflineShowStackPanel
        End Get
    End Property

#End Region

#End Region

#Region " Command Properties "

    Public ReadOnly Property ConnectCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnConnect)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region " Methods "

    Public Sub New()
        Initialize()
    End Sub

    Private Sub Initialize()
        Me.HelpLink = Help.Force_Clinic_CheckIn

        Me.IsPageLoading = False
        RaisePropertyChanged(Function() IsPageLoading)
        Me.PageIsReadOnly = False
        ' The listing is loaded only when all three hold: the client is online, is not itself an
        ' offline server and is not configured to use one; any other combination shows the offline
        ' message instead.
        If ProxyService.DisconnectedParameters.Online AndAlso Not ProxyService.DisconnectedParameters.IsOfflineServer AndAlso Not ProxyService.DisconnectedParameters.IsConfiguredToUseOfflineServer Then
            Me.UpdateClinicListing()
        Else
            Me._IsOfflineShowStackPanel = True

            Me.ClinicList = Nothing
            ' The field is written directly, so no ErrorMessage change notice is raised here.
            Me._ErrorMessage = StringTable.Clinic.ValidationErrorMessages.CannotForceCheckInFromOffline & ControlChars.Cr
            Me.RaisePropertyChanged("IsOfflineShowStackPanel")
        End If
    End Sub

    Private Sub OnConnect(ByVal Param As Object)
        ' Order matters: the check-in runs first, then the list is rebuilt from the model so it
        ' shows what remains checked out.
        Me.StartForceCheckIn()
        Me.UpdateClinicListing()
    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub StartForceCheckIn()
        ' ToList takes a snapshot of the ticked rows; the loop below removes rows from ClinicList,
        ' which would throw if that collection were enumerated directly while being changed.
        Dim clinics As List(Of ForcedCheckInClinicGridItem) = (From s In Me.ClinicList Where s.IsChecked Select s).ToList
        Dim chkOuts As New List(Of Model.Checkout)

        For Each ClinicItem In clinics
            ClinicItem.Checkout.CheckInByAppUserID = Model.AppUser.LoggedInUser.ID
            ClinicItem.Checkout.CheckInDate = Model.TormevoDateTime.Now
            chkOuts.Add(ClinicItem.Checkout)
            Me.ClinicList.Remove(ClinicItem)
        Next

        ' With nothing ticked the model is not called at all; only a status message is posted.
        If chkOuts.Count = 0 Then
            Me.PostStatusMessage("No clinic selected")
        Else
            Model.Checkout.ForceCheckIn(chkOuts)
            Me.PostStatusMessage("Forced checkin completed")
        End If
    End Sub

    ''' <summary>
    ''' True when clinics this machine checked out were checked in by force on the state server,
    ''' so the machine's offline database must be cleaned up.
    ''' </summary>
    Public Shared Function CheckIfMachineWasForceCheckedIn(ByVal MachineName As String) As Boolean
        Return Model.Checkout.GetForcedCheckIns(MachineName).Any()
    End Function

    Private Sub UpdateClinicListing()
        Dim newClinicList As New ObjectModel.ObservableCollection(Of ForcedCheckInClinicGridItem)

        ' Assigning through the property raises the change notices, so the view rebinds to this
        ' fresh collection before it is filled.
        Me.ClinicList = New ObjectModel.ObservableCollection(Of ForcedCheckInClinicGridItem)
        ' Each model checkout is wrapped in a grid item, whose constructor precomputes the display
        ' strings.
        newClinicList = New ObjectModel.ObservableCollection(Of ForcedCheckInClinicGridItem)(Model.Checkout.GetAllCheckouts(Nothing).ConvertAll(Function(chkOut As Model.Checkout) New ForcedCheckInClinicGridItem(chkOut)))

        Me.ClinicList.Clear()
        For Each ClinicItem In newClinicList
            Me.ClinicList.Add(ClinicItem)
        Next
        ' Adding items raises only the collection's own change events, so the enabled flag, which
        ' depends on Count, is re-announced after filling.
        RaisePropertyChanged("IsCheckInEnabled")
    End Sub

#End Region

End Class

Public Class ForcedCheckInClinicGridItem
    Inherits ViewModelBase

#Region " Properties "

#Region " MachineName "

    Private _machineName As String

    Public ReadOnly Property MachineName As String
        Get
            Return Me._machineName
        End Get
    End Property

#End Region

#End Region

#Region " Checkout "

    Private _checkOut As Model.Checkout

    Public ReadOnly Property Checkout As Model.Checkout
        Get
            Return Me._checkOut
        End Get
    End Property

#End Region


#Region " Clinic(s) Property "

    Private _clinics As String

    Public ReadOnly Property Clinics As String
        Get
            Return Me._clinics
        End Get
    End Property

    Private _clinicNameList As List(Of String)
    ''' <summary>
    ''' Joins the names one per line; AppendLine adds a line break after each, so names A and B give
    ''' A, break, B, break, and no names give String.Empty.
    ''' </summary>
    Private Function GetClinicNameList() As String
        If Me._clinicNameList IsNot Nothing AndAlso Me._clinicNameList.Count > 0 Then
            Dim sb As New System.Text.StringBuilder

            For Each s In Me._clinicNameList
                sb.AppendLine(s)
            Next

            Return sb.ToString()
        Else
            Return String.Empty
        End If
    End Function
#End Region


#Region " New "

    Public Sub New(ByVal checkout As Model.Checkout)

        Me._checkedOutBy = checkout.CreatedByAppUserID.ToString
        Me._checkedOutDate = checkout.CheckOutDate.ToString
        Me._machineName = checkout.MachineName

        ' The name list is created only when there are clinic checkouts, so it stays Nothing
        ' otherwise and GetClinicNameList returns String.Empty.
        If checkout.ClinicCheckouts IsNot Nothing AndAlso checkout.ClinicCheckouts.Count > 0 Then
            If Me._clinicNameList Is Nothing Then
                Me._clinicNameList = New List(Of String)
            End If
            For Each cc As Model.ClinicCheckout In checkout.ClinicCheckouts
                Me._clinicNameList.Add(cc.Clinic.ClinicName)
            Next
        End If

        ' Must run after the loop above, since it reads the filled name list.
        Me._clinics = GetClinicNameList()

        Me._checkOut = checkout
    End Sub

#End Region

#Region " CheckedOutDate "

    Private _checkedOutDate As String

    Public ReadOnly Property CheckedOutDate As String
        Get
            Return Me._checkedOutDate
        End Get
    End Property

#End Region

#Region " CheckOutBy "

    Private _checkedOutBy As String

    Public ReadOnly Property CheckedOutBy As String
        Get
            Return Me._checkedOutBy
        End Get
    End Property

#End Region

#Region " IsChecked "

    Private _isChecked As Boolean

    Public Property IsChecked() As Boolean
        Get
            Return Me._isChecked
        End Get
        Set(ByVal value As Boolean)
            Me._isChecked = value
            Me.RaisePropertyChanged("IsChecked")
        End Set
    End Property

#End Region

End Class
