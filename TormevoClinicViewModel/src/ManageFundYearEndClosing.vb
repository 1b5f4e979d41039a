' Lists closed fiscal years of funds and lets a permitted user reopen or close a selected year, or
' open it in a detail view. The constructor loads the funds and every year-end close record.
' Choosing a fund replaces that list with the fund's records through a background task. The year
' operation picks a reopen or close prompt from the selected record's current state. The confirmed
' choice updates the record, saves it and refreshes its lock icon. Each record is wrapped in
' FundYearEndHelper, which derives the display values and lazily builds a comment thread view
' model.
Imports System.Windows.Documents
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Framework.Controls
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.StringTable

Public Class ManageFundYearEndClosing
    Inherits ViewModelBase
    ''' <summary>
    ''' Starts as an empty list, so Funds is not Nothing when the load returns Nothing or no rows.
    ''' </summary>
    Private m_Funds As List(Of Fund) = New List(Of Fund)
    Private m_SelectedFund As Fund
    ''' <summary>
    ''' A thread-safe collection, because ThreadedGetYearsByFunds clears and fills it from a
    ''' background task.
    ''' </summary>
    Private m_YearFunds As New ThreadSafeObservableCollection(Of FundYearEndHelper)

    Public Property m_HelpLink As String
    Public Overrides Property HelpLink As String
        Get
            ' An empty or unset link falls back to the help topic for year-end closing of other
            ' funds, which is then stored.
            If String.IsNullOrEmpty(m_HelpLink) Then
                m_HelpLink = Help.Manage_Year_End_Closing_Other_Funds
            End If

            Return m_HelpLink
        End Get
        Set(value As String)
            m_HelpLink = value
            RaisePropertyChanged("HelpLink")
        End Set
    End Property

    ''' <summary>
    ''' Loading runs synchronously. Funds replace the empty default only when at least one is
    ''' returned. The initial list holds the close records of all funds, not of one fund.
    ''' </summary>
    Public Sub New()
        Dim _Funds As List(Of Fund) = Fund.GetFundsExclude()
        Dim _YearFunds As List(Of FundYearEndClose) = FundYearEndClose.GetFundYearsEndClose()

        If _Funds IsNot Nothing AndAlso _Funds.Count <> 0 Then
            m_Funds = _Funds
        End If
        If _YearFunds IsNot Nothing AndAlso _YearFunds.Count <> 0 Then
            For Each item As FundYearEndClose In _YearFunds
                Dim _FundYearEndHelper As New FundYearEndHelper(item)

                YearFunds.Add(_FundYearEndHelper)
            Next

        Else
            PostStatusMessage(StringTable.Finance.FundYearEndClosing.InformationalMessages.NoClosedYear)
        End If
    End Sub

    Public ReadOnly Property Funds() As List(Of Fund)
        Get
            Return m_Funds
        End Get
    End Property
    Public Property SelectedFund() As Fund
        Get
            Return m_SelectedFund
        End Get
        Set(ByVal value As Fund)
            m_SelectedFund = value
            ' Setting Nothing skips the reload, so the list keeps showing the previous fund's
            ' years.
            If m_SelectedFund IsNot Nothing Then
                GetYearsByFunds()
            End If
            RaisePropertyChanged("SelectedFund")
        End Set
    End Property

    Public Property YearFunds() As ThreadSafeObservableCollection(Of FundYearEndHelper)
        Get
            Return m_YearFunds
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of FundYearEndHelper))
            m_YearFunds = value
            RaisePropertyChanged("YearFunds")
        End Set
    End Property
    Private m_SelectedYearMonth As FundYearEndHelper
    Public Property SelectedYearMonth As FundYearEndHelper
        Get
            Return m_SelectedYearMonth
        End Get
        Set(ByVal value As FundYearEndHelper)
            m_SelectedYearMonth = value
            RaisePropertyChanged("SelectedYearMonth")
        End Set
    End Property

    Public ReadOnly Property CloseYearFundCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCloseYearFund, AddressOf CanManageFundYearEndClosing)
        End Get
    End Property

    Private Sub OnCloseYearFund(ByVal Obj As Object)
        ' CType from a String to NavMgrNavigationPayload needs a conversion defined on that type.
        ' Unlike OnViewYear, this passes no view model.
        EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(CType("FundYearEndClosing", NavMgrNavigationPayload))
    End Sub

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal Obj As Object)
        EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#Region "YearOperation"
    Private Sub GetYearsByFunds()
        ' Each task pairs an action with its argument. The selected fund goes in as that argument.
        ' IsPageLoading is set before start and reset by the task itself.
        Dim _AsyncTasks As New List(Of Tuple(Of Action(Of Object), Object))

        _AsyncTasks.Add(New Tuple(Of Action(Of Object), Object)(AddressOf ThreadedGetYearsByFunds, m_SelectedFund))
        IsPageLoading = True
        StartAsynchronousTasks(_AsyncTasks.ToArray())
    End Sub
    Private Sub ThreadedGetYearsByFunds(ByVal Obj As Object)
        ' The fund is captured when the task is queued and passed in, so a later change of
        ' the selection does not affect this load.
        Dim _YearFunds As List(Of FundYearEndClose) = FundYearEndClose.GetFundYearsEndCloseByFundID(CType(Obj, Fund).ID)

        ' The list is cleared first, so when the fund has no closed years only the message
        ' is shown.
        YearFunds.Clear()
        ' Same wrapping as the constructor, but an empty result posts NoResultFound rather than
        ' NoClosedYear.
        If _YearFunds IsNot Nothing AndAlso _YearFunds.Count <> 0 Then
            For Each item As FundYearEndClose In _YearFunds
                Dim _FundYearEndHelper As New FundYearEndHelper(item)

                YearFunds.Add(_FundYearEndHelper)
            Next
        Else
            ' No result found
            PostStatusMessage(StringTable.Finance.FundYearEndClosing.InformationalMessages.NoResultFound)
        End If
        IsPageLoading = False
    End Sub

    Public ReadOnly Property YearOperationCommand As ICommand
        Get
            ' This is gated by the other-funds permission, while CloseYearFundCommand uses the
            ' general year-end closing permission.
            Return New RelayCommand(AddressOf OnYearOperation, AddressOf CanManageFundYearEndClosingOtherFunds)
        End Get
    End Property

    Private Sub OnYearOperation(ByVal Obj As Object)
        If SelectedYearMonth IsNot Nothing Then
            ' Nothing or False means the year is closed, so reopening is offered, and True means
            ' closing is offered. For example, IsYearReopen = Nothing shows the reopen prompt;
            ' after Yes it is True, so the next press shows the close prompt.
            If Not SelectedYearMonth.YearReopen.HasValue OrElse Not SelectedYearMonth.YearReopen.Value Then
                Dim _message As String = String.Format(StringTable.Finance.FundYearEndClosingOtherFunds.PromptMessages.ReopenYear)
                ShowMessageBox(_message, StringTable.Finance.FundYearEndClosingOtherFunds.PromptMessages.ReopenYearConfirmation, MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnReopenYear, False)
            Else
                Dim _message As String = String.Format(StringTable.Finance.FundYearEndClosingOtherFunds.PromptMessages.CloseYear)
                ShowMessageBox(_message, StringTable.Finance.FundYearEndClosingOtherFunds.PromptMessages.CloseYearConfirmation, MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnCloseYear, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Yes records who reopened the year and when, saves, and refreshes the icon. No, the only
    ''' other answer of a YesNo box, leaves the record untouched.
    ''' </summary>
    Private Sub OnReopenYear(ByVal e As MessageBoxButtonPressedEventArgs)
        Select Case e.Result
            Case MessageBoxResult.Yes
                ' Reopen year
                SelectedYearMonth.FundYearEndClose.IsYearReopen = True
                SelectedYearMonth.FundYearEndClose.YearReopenByAppUserID = AppUser.LoggedInUser.ID
                SelectedYearMonth.FundYearEndClose.YearReopenOnDateTime = TormevoDateTime.Now
                SelectedYearMonth.FundYearEndClose.Save()
                ' Only Status is re-raised, which is enough to swap the lock image for the unlock
                ' image in the list.
                SelectedYearMonth.UpdateStatus()
                PostStatusMessage(StringTable.Finance.FundYearEndClosingOtherFunds.InformationalMessages.ReopenYearSuccessfully)
                Exit Select

            Case MessageBoxResult.No
                Exit Select
        End Select
    End Sub

    Private Sub OnCloseYear(ByVal e As MessageBoxButtonPressedEventArgs)
        Select Case e.Result
            Case MessageBoxResult.Yes
                ' Close year
                SelectedYearMonth.FundYearEndClose.IsYearReopen = False
                ' Closing again clears the reopen user and time, so the record keeps only its
                ' original close details.
                SelectedYearMonth.FundYearEndClose.YearReopenByAppUserID = Nothing
                SelectedYearMonth.FundYearEndClose.YearReopenOnDateTime = Nothing
                SelectedYearMonth.FundYearEndClose.Save()
                SelectedYearMonth.UpdateStatus()
                PostStatusMessage(StringTable.Finance.FundYearEndClosingOtherFunds.InformationalMessages.CloseYearSuccessfully)

                Exit Select

            Case MessageBoxResult.No
                Exit Select
        End Select
    End Sub

    ''' <summary>
    ''' A fund's year can be closed by users with update access to the fund year-end closing.
    ''' </summary>
    Private Function CanManageFundYearEndClosing(ByVal Parameter As Object) As Boolean
        Return SecurityManager.HasUpdateAccess(PermissionCollections.ManageFundYearEndClosing)
    End Function

    ''' <summary>
    ''' The other funds' years can be closed, reopened and viewed by users with update access to
    ''' the year-end closing of other funds.
    ''' </summary>
    Private Function CanManageFundYearEndClosingOtherFunds(ByVal Parameter As Object) As Boolean
        Return SecurityManager.HasUpdateAccess(PermissionCollections.ManageFundYearEndClosingOtherFunds)
    End Function

    Public ReadOnly Property ViewYearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnViewYear, AddressOf CanManageFundYearEndClosingOtherFunds)
        End Get
    End Property

    Private Sub OnViewYear(ByVal Obj As Object)
        If SelectedYearMonth IsNot Nothing Then
            ' The selected record is handed to a new FundYearEndClosing view model, so the detail
            ' view opens on that year.
            Dim _vm As New FundYearEndClosing(SelectedYearMonth.FundYearEndClose)
            EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "FundYearEndClosing", .ViewModel = _vm})
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Wraps one year-end close record for display. Year, Fund and ClosedByUser run a model lookup
    ''' on every read instead of caching the result.
    ''' </summary>
    Public Class FundYearEndHelper
        Inherits ViewModelBase
        Private m_FundYearEndClose As FundYearEndClose
        Public Sub New(ByVal FundYearEndClose As FundYearEndClose)
            m_FundYearEndClose = FundYearEndClose
        End Sub

        Public ReadOnly Property YearReopen() As Boolean?
            Get
                Return m_FundYearEndClose.IsYearReopen
            End Get
        End Property

        Public ReadOnly Property FundYearEndClose() As FundYearEndClose
            Get
                Return m_FundYearEndClose
            End Get
        End Property

        Public ReadOnly Property Year() As String
            Get
                Return FiscalYear.GetByID(m_FundYearEndClose.FiscalYearID).Description
            End Get
        End Property
        Public ReadOnly Property Fund() As String
            Get
                Return Tormevo.Model.Fund.GetFundByID(m_FundYearEndClose.FundID).Name
            End Get
        End Property

        ''' <summary>
        ''' Pack URIs into the view assembly's resources, chosen by Status.
        ''' </summary>
        Private m_LockPath As String = "/Tormevo.Clinic.View;component/Resources/Images/lock.png"
        Private m_UnlockPath As String = "/Tormevo.Clinic.View;component/Resources/Images/unlock.png"
        Public ReadOnly Property Status() As String
            Get
                ' GetValueOrDefault treats Nothing as False, so a record never reopened shows the
                ' lock image.
                If m_FundYearEndClose.IsYearReopen.GetValueOrDefault() Then
                    Return m_UnlockPath
                Else
                    Return m_LockPath
                End If
            End Get
        End Property

        Public ReadOnly Property ClosedDate() As DateTime
            Get
                Return m_FundYearEndClose.YearClosedOnDateTime
            End Get
        End Property

        Public ReadOnly Property ClosedByUser() As String
            Get
                Return AppUser.GetUser(m_FundYearEndClose.YearClosedByAppUserID).UserName
            End Get
        End Property

#Region "Threaded Comments"
        Private m_ThreadedCommentsVM As ThreadedComments
        Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
            Get
                ' Built once, on first read, so the three handlers are attached only once.
                ' CommentThreadID is nullable: Nothing <> 0 yields Nothing, which If treats as
                ' False. For example, 42 loads thread 42, while Nothing or 0 gives an empty
                ' thread.
                If m_ThreadedCommentsVM Is Nothing Then
                    If m_FundYearEndClose IsNot Nothing AndAlso m_FundYearEndClose.CommentThreadID <> 0 Then
                        m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = m_FundYearEndClose.CommentThreadID.Value})
                    Else
                        m_ThreadedCommentsVM = New ThreadedComments()
                    End If

                    AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                    AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                    AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
                End If

                Return m_ThreadedCommentsVM
            End Get
        End Property

        Public ReadOnly Property ShowComments() As Boolean
            Get
                ' True whenever an ID is present, 0 included, although ThreadedCommentsVM treats 0
                ' like no thread.
                Return m_FundYearEndClose.CommentThreadID.HasValue
            End Get
        End Property

        Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
            If m_ThreadedCommentsVM IsNot Nothing Then
                ' Copies only a dirty state up to the helper; this never resets the helper's flag
                ' to clean.
                If m_ThreadedCommentsVM.PageIsDirty Then
                    PageIsDirty = True
                End If
            End If
        End Sub
#End Region

        Public Sub UpdateStatus()
            ' Called after the reopen flag changes, because Status derives from the record and
            ' raises no change event of its own.
            RaisePropertyChanged("Status")
        End Sub
    End Class
End Class
