' Lists the closed participation months for the current user's state agency and starts closing the
' next one. The constructor runs Initialize, which fetches the closed-month records and wraps each
' in HelperClosedMonth for display, or posts a status message when there are none. The close
' command builds a MonthEndClosing view model for the month chosen by NextMonthToClose and asks
' the navigation manager to show it. Cancel publishes a navigate-back event.
Imports System.Collections.ObjectModel
Imports Tormevo.Model

Public Class ManageMonthEndClosing

    Inherits Tormevo.Clinic.ViewModel.ViewModelBase

#Region " Helper Classes "
    ''' <summary>
    ''' Each getter runs its lookup by ID every time it is read, so the month description and user
    ''' name are fetched again rather than cached.
    ''' </summary>
    Public Class HelperClosedMonth
        Inherits ViewModelBase

        Private m_MonthEndCLose As MonthEndClose

        Public Sub New(ByVal MonthEndClose As MonthEndClose)
            m_MonthEndCLose = MonthEndClose
        End Sub

        Public ReadOnly Property ClosedMonth() As String
            Get
                Return ParticipationMonth.GetParticipationMonth(Me.m_MonthEndCLose.ParticipationMonthID).Description

            End Get
        End Property

        Public ReadOnly Property ClosedMonthDate() As Date
            Get
                Return Me.m_MonthEndCLose.MonthClosedOnDateTime

            End Get
        End Property

        Public ReadOnly Property ClosedByUser() As String
            Get
                Return AppUser.GetUser(Me.m_MonthEndCLose.MonthClosedByAppUserID).UserName
            End Get
        End Property

        Public ReadOnly Property IsClosedFiscalYear() As String
            Get
                Return Nothing
            End Get
        End Property


    End Class

#End Region


    Public Sub New()
        Initialize()
    End Sub

    Public Property MonthsClosed() As ObservableCollection(Of HelperClosedMonth)
        Get
            Return m_MonthsClosed
        End Get
        Set(ByVal value As ObservableCollection(Of HelperClosedMonth))
            m_MonthsClosed = value
        End Set
    End Property

    Private m_MonthsClosed As New ObservableCollection(Of HelperClosedMonth)

    Public Sub Initialize()
        Dim ClosedMonths = MonthEndClose.GetAllClosedMonths(AppUser.GetStateAgencyID)
        ' Count is used as a condition, so any nonzero count counts as true. A null or empty
        ' result falls through to the status message.
        If ClosedMonths IsNot Nothing AndAlso ClosedMonths.Count Then
            For Each month As MonthEndClose In ClosedMonths
                Dim newHelper As New HelperClosedMonth(month)
                ' Appends to the existing collection without clearing it, so calling Initialize
                ' again adds the same records a second time.
                MonthsClosed.Add(newHelper)
            Next
        Else
            PostStatusMessage("No Months Closed", Events.StatusMessageTypeEnum.Informational)
        End If

    End Sub

    Public ReadOnly Property CloseNextMonthCommand() As System.Windows.Input.ICommand
        Get
            ' Each read creates a new RelayCommand around the same handler.
            Return New RelayCommand(AddressOf OnCloseNextMonth)
        End Get
    End Property

    Public ReadOnly Property OnCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCloseNextMonth(Obj As Object)
        Dim _ViewModel As New MonthEndClosing(New ManageYearEndClosing.YearAndMonthHelper(NextMonthToClose(), Nothing))
        ' Navigation is requested by view name, with the prepared view model as the payload.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload With {.View = "MonthEndClosing", .ViewModel = _ViewModel})
    End Sub

    ''' <summary>
    ''' The participation month after the last one closed for the user's state agency; with none
    ''' closed yet, the month before the current one.
    ''' </summary>
    Public Shared Function NextMonthToClose() As ParticipationMonth
        Dim LastClosed = MonthEndClose.GetLastClosedMonth(AppUser.GetStateAgencyID)
        ' For example, if the last closed month starts on 1 March, the lookup date is 1 April. If
        ' no month is closed, a date of 15 May gives a lookup date of 15 April.
        Dim Day = If(LastClosed Is Nothing, TormevoDate.Today.AddMonths(-1), ParticipationMonth.GetParticipationMonth(LastClosed.ParticipationMonthID).StartDate.AddMonths(1))
        Return ParticipationMonth.GetParticipationMonth(Day)
    End Function

    Private Sub OnCancel(Obj As Object)
        ' Only navigation happens, and the closed-month list is not changed.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub


End Class
