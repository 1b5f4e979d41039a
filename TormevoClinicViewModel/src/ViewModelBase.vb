' Supplies the base behaviour shared by the clinic view models: property-change notification,
' page-level state that is also republished on the event service, per-property validation,
' background task helpers, message boxes, navigation commands and automatic log-off. Validation
' state lives in one dictionary keyed by property name. ProcessPropertyChanged clears a property's
' entry and raises PropertyChangedValidate, so subclass handlers can re-add messages through
' AddValidationError. The read-only lists ErrorMessages, WarningMessages and
' InformationalMessages, and IsValid, are all computed from that dictionary each time they are
' read. The task helpers raise and lower a shared counter that HasRunningTasks reports, and route
' task failures to the log and to ErrorVM.
Imports Tormevo.Framework
Imports Tormevo.Framework.Reflection
Imports Tormevo.Clinic.ViewModel.Attributes
Imports Tormevo.Clinic.ViewModel.Events
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Threading
Imports Tormevo.Logging
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Events
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Input

''' <summary>
''' Combines NotifyPropertyChangedBase notification with IDataErrorInfo, so bindings can read
''' per-property messages, and with IWashable, whose dirty flag and clean command are mapped onto
''' PageIsDirty and Clean.
''' </summary>
Public Class ViewModelBase
    Inherits NotifyPropertyChangedBase
    Implements IDataErrorInfo
    Implements IWashable
    Implements IViewModel

    Private m_ItemEditCommited As Boolean = False
    Private m_IsEditing As Boolean = False
    Private m_PageTitle As String
    Private m_ImageResource As String
    Private m_LoggedinUserName As String
    Private m_SelectedLocationName As String
    Protected m_IsPageDirty As Boolean 'Use m_IsPageDirty to add file level attribute PageIsDirty in sub-classes for good property notification change
    Protected m_IsValid As Boolean = True
    ''' <summary>
    ''' Maps a property name to a tuple of its messages, the MessageType applied to all of them, and
    ''' whether they appear in ValidationErrors and the lists derived from it. A Tuple cannot be
    ''' changed, so updating the type or flag means removing the entry and adding a new tuple that
    ''' reuses the same message list.
    ''' </summary>
    Private m_ValidationErrors As New Dictionary(Of String, Tuple(Of List(Of String), MessageType, Boolean))()
    Private m_IsValidationErrorSummaryVisible As Boolean = False
    Private m_AppPermissionCode As Integer
    Private m_PageIsUpdateEnabled As Boolean
    Protected m_PageIsReadOnly As Boolean
    Private m_CurrentNavigationMode As NavigationModes
    ''' <summary>
    ''' Counts actions started by the StartAsynchronousTasks helpers that have not been released
    ''' yet. It is changed only through Interlocked, because task continuations run on pool threads.
    ''' </summary>
    Private m_ThreadedProcessCount As Integer = 0
    Private m_ErrorMessages As IEnumerable(Of String)
    Private m_WarningMessages As IEnumerable(Of String)
    Private m_InformationalMessages As IEnumerable(Of String)

    Private m_HelpLink As String
    ''' <summary>
    ''' Shared by every instance. When it is True, the fire-and-forget task helpers block until
    ''' their tasks finish.
    ''' </summary>
    Private Shared _SuppressAsync As Boolean = False
    ''' <summary>
    ''' Captured once at construction. Ui posts work through it, so work is queued to the dispatcher
    ''' that existed when the view model was built.
    ''' </summary>
    Private ReadOnly m_dispatcher As Dispatcher
    Private m_ParentVM As ViewModelBase
    Private m_ListenforErrorChanges As Boolean

    Public Sub New()
        ' Inside a running WPF application the application dispatcher is used. Otherwise the
        ' creating thread's dispatcher is used, and its unhandled exceptions are rethrown through
        ' DispatcherUnhandledException.
        If System.Windows.Application.Current IsNot Nothing Then
            m_dispatcher = System.Windows.Application.Current.Dispatcher
        Else
            m_dispatcher = Dispatcher.CurrentDispatcher
            AddHandler m_dispatcher.UnhandledException, AddressOf DispatcherUnhandledException
        End If
    End Sub

    Public Property ItemEditCommited As Boolean
        Get
            Return m_ItemEditCommited
        End Get
        Set(value As Boolean)
            m_ItemEditCommited = value
            RaisePropertyChanged("ItemEditCommited")
        End Set
    End Property
    Public Property ParentVM As ViewModelBase
        Get
            Return m_ParentVM
        End Get
        Set(value As ViewModelBase)
            m_ParentVM = value
            RaisePropertyChanged("ParentVM")
        End Set
    End Property

    Public Property ListenforErrorChanges As Boolean
        Get
            Return m_ListenforErrorChanges
        End Get
        Set(value As Boolean)
            ' The early exit keeps a repeated True from subscribing the same handler twice, and
            ' keeps a repeated False from unsubscribing when nothing is subscribed.
            If m_ListenforErrorChanges = value Then Exit Property
            m_ListenforErrorChanges = value
            ' Subscribes when set to True and unsubscribes when set to False. The handler is
            ' called on the UI thread.
            If value Then
                EventService.GetEvent(Of VMErrorListChangedEvent).Subscribe(New Action(Of ViewModelBase)(AddressOf OnErrorListChanged), ThreadOption.UIThread)
            Else
                ' The delegate is built from the same method on the same instance as the one
                ' passed to Subscribe, and delegates with the same target and method compare
                ' equal.
                EventService.GetEvent(Of VMErrorListChangedEvent).Unsubscribe(New Action(Of ViewModelBase)(AddressOf OnErrorListChanged))
            End If
        End Set
    End Property

    Public Property LoggedinUserName() As String
        Get
            Return m_LoggedinUserName
        End Get
        Set(ByVal value As String)
            m_LoggedinUserName = value
            RaisePropertyChanged("LoggedinUserName")
            ' Every assignment both raises PropertyChanged and publishes the new name, even when
            ' the value has not changed, so other views can show the signed-in user.
            EventService.GetEvent(Of SetLoggedinUserNameEvent).Publish(value)
        End Set
    End Property


    Public Property SelectedLocationName() As String
        Get
            Return m_SelectedLocationName
        End Get
        Set(ByVal value As String)
            m_SelectedLocationName = value
            RaisePropertyChanged("SelectedLocationName")
            EventService.GetEvent(Of SetSelectedLocationNameEvent).Publish(value)
        End Set
    End Property


    ''' <summary>
    ''' Overridable. The base setter notifies bindings and publishes the title through
    ''' SetPageTitleEvent. End_Initialize assigns it through this property.
    ''' </summary>
    Public Overridable Property PageTitle() As String
        Get
            Return m_PageTitle
        End Get
        Set(ByVal value As String)
            m_PageTitle = value
            RaisePropertyChanged("PageTitle")
            EventService.GetEvent(Of SetPageTitleEvent).Publish(value)
        End Set
    End Property

    Public Property ImageResource() As String
        Get
            Return m_ImageResource
        End Get
        Set(ByVal value As String)
            m_ImageResource = value
            ' Only publishes the value. No PropertyChanged is raised for ImageResource, so
            ' bindings on this property see only the first value they read.
            EventService.GetEvent(Of SetContentPageImageResourceEvent).Publish(value)

        End Set
    End Property

    Public Overridable Property PageIsDirty As Boolean
        Get
            Return m_IsPageDirty
        End Get
        Set(ByVal value As Boolean)
            ' Backing field kept in the protected m_IsPageDirty field. Every assignment republishes the
            ' dirty indicators, even when the value is unchanged.
            m_IsPageDirty = value
            TriggerPageIsDirtyDisplay(value)
            RaisePropertyChanged("PageIsDirty")
        End Set
    End Property

    ''' <summary>
    ''' Forwards the IWashable flag to PageIsDirty, so an override of PageIsDirty also governs
    ''' IsDirty.
    ''' </summary>
    Public Overridable Property IsDirty As Boolean Implements IWashable.IsDirty
        Get
            Return PageIsDirty
        End Get
        Set(value As Boolean)
            PageIsDirty = value
        End Set
    End Property

    Public Property IsEditing() As Boolean
        Get
            Return m_IsEditing
        End Get
        Set(ByVal value As Boolean)
            m_IsEditing = value
            RaisePropertyChanged("IsEditing")
        End Set
    End Property

    Public ReadOnly Property NavigateBackCanExecute As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True while any counted action is still outstanding. For example, after
    ''' StartAsynchronousTasks with three actions the counter is 3 until the continuation subtracts
    ''' 3.
    ''' </summary>
    Public ReadOnly Property HasRunningTasks As Boolean
        Get
            Return m_ThreadedProcessCount > 0
        End Get
    End Property

    Public Property CurrentNavigationMode As NavigationModes
        Get
            Return m_CurrentNavigationMode
        End Get
        Set(ByVal value As NavigationModes)
            ' Stores the mode without raising PropertyChanged, so bindings are not told about
            ' changes.
            If m_CurrentNavigationMode = value Then Exit Property
            m_CurrentNavigationMode = value
        End Set
    End Property

    Public Property AppPermissionCode As Integer
        Get
            Return m_AppPermissionCode
        End Get
        Set(ByVal value As Integer)
            m_AppPermissionCode = value
            ' Derives the page's access flags from the code before announcing AppPermissionCode.
            ' Each flag's own setter raises its own notification, so bindings see PageIsReadOnly
            ' and PageIsUpdateEnabled change first.
            PageIsReadOnly = SecurityManager.IsReadOnly(m_AppPermissionCode, False)
            PageIsUpdateEnabled = SecurityManager.HasUpdateAccess(m_AppPermissionCode, True)

            RaisePropertyChanged("AppPermissionCode")
        End Set
    End Property
    Public Overridable Property PageIsUpdateEnabled As Boolean
        Get
            Return m_PageIsUpdateEnabled
        End Get
        Set(ByVal value As Boolean)
            m_PageIsUpdateEnabled = value
            RaisePropertyChanged("PageIsUpdateEnabled")
        End Set
    End Property
    Public Overridable Property PageIsReadOnly As Boolean
        Get
            Return m_PageIsReadOnly
        End Get
        Set(ByVal value As Boolean)
            m_PageIsReadOnly = value
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    Public Overridable Property HelpLink As String
        Get
            Return m_HelpLink
        End Get
        Set(ByVal value As String)
            m_HelpLink = value
            RaisePropertyChanged("HelpLink")
        End Set
    End Property
    ''' <summary>
    ''' Set to True by End_Initialize and back to False by PageLoadingIsCompleteCallback.
    ''' </summary>
    Private m_IsPageLoading As Boolean = False
    Public Property IsPageLoading As Boolean
        Get
            Return m_IsPageLoading
        End Get
        Set(ByVal value As Boolean)
            m_IsPageLoading = value
            RaisePropertyChanged("IsPageLoading")
        End Set
    End Property

#Region "Threading"
    '==============================
    Public Sub StartAsynchronousTasks(ByVal ParamArray Actions() As Action)

        ' Sized from the action count. An empty call gives a zero-length array, and
        ' TaskFactory.ContinueWhenAll rejects an empty task array with an ArgumentException.
        Dim myTasks(Actions.Count - 1) As Task
        Dim i As Integer = 0
        For Each Action In Actions
            myTasks(i) = Task.Factory.StartNew(Action)
            i += 1
        Next
        ' The counter is raised by the number of tasks actually started. The continuation lowers
        ' it by the same i, so the running total returns to its earlier value.
        Interlocked.Add(m_ThreadedProcessCount, i)
        Thread.BeginThreadAffinity()
        ' Runs on a pool thread once every task has finished, whether it ran to completion or
        ' faulted. Reading Task.Exception there also marks each fault as observed.
        Task.Factory.ContinueWhenAll(myTasks, Sub(CompletedTasks)
                                                  Dim TaskExceptions As New List(Of Exception)
                                                  Dim ExceptionKeys As New List(Of String)
                                                  For Each Task In CompletedTasks
                                                      If Task.Exception IsNot Nothing Then
                                                          TaskExceptions.Add(Task.Exception)
                                                          ' Each faulted task's AggregateException is logged
                                                          ' on its own. The key the logger returns is kept at
                                                          ' the same position as the exception, so ErrorVM
                                                          ' gets matching lists.
                                                          ExceptionKeys.Add(Tormevo.Logging.Logs.TormevoUnhandledException.Log(Task.Exception))
                                                      End If
                                                  Next
                                                  If TaskExceptions.Count > 0 Then
                                                      ErrorVM.DisplayException(Nothing, ExceptionKeys, TaskExceptions)
                                                  End If
                                                  ' It would be nice to be able to display a summary error message that all of the errors happened.
                                                  Interlocked.Add(m_ThreadedProcessCount, -i)
                                              End Sub)
        ' Returns at once unless the shared SuppressAsync flag is set. When it is set, the caller
        ' waits here for all tasks to finish.
        SuppressAsyncTaskWaitAllIgnoreErrors(myTasks)
    End Sub

    ''' <summary>
    ''' Same flow as the Action overload, but each action receives its paired state object through
    ''' StartNew's state argument.
    ''' </summary>
    Public Sub StartAsynchronousTasks(ByVal ParamArray Actions() As Tuple(Of Action(Of Object), Object))

        Dim myTasks(Actions.Count - 1) As Task

        Dim i As Integer = 0
        For Each MyAction In Actions
            myTasks(i) = Task.Factory.StartNew(MyAction.Item1, MyAction.Item2)
            i += 1
        Next
        Interlocked.Add(m_ThreadedProcessCount, i)
        Thread.BeginThreadAffinity()
        Task.Factory.ContinueWhenAll(myTasks, Sub(CompletedTasks)
                                                  Dim TaskExceptions As New List(Of Exception)
                                                  Dim ExceptionKeys As New List(Of String)
                                                  For Each Task In CompletedTasks
                                                      If Task.Exception IsNot Nothing Then
                                                          ExceptionKeys.Add(Tormevo.Logging.Logs.TormevoUnhandledException.Log(Task.Exception))
                                                          TaskExceptions.Add(Task.Exception)
                                                      End If
                                                  Next
                                                  If TaskExceptions.Count > 0 Then
                                                      ErrorVM.DisplayException(Nothing, ExceptionKeys, TaskExceptions)
                                                  End If
                                                  ' It would be nice to be able to display a summary error message that all of the errors happened.
                                                  Interlocked.Add(m_ThreadedProcessCount, -i)
                                              End Sub)
        SuppressAsyncTaskWaitAllIgnoreErrors(myTasks)
    End Sub

    'Method complete run of Action(of Object) tasks
    ' It will  block until  all tasks are complete or get an unhandled exception . Unhandled Exception will be thrown To caller.
    Public Sub StartAsynchronousTasksAndWait(ByVal ParamArray Actions() As Tuple(Of Action(Of Object), Object))
        ' Starts every action and then blocks the caller until all of them end. The continuation
        ' still logs each failure and shows it through ErrorVM, independently of the rethrow
        ' below.
        Dim myTasks(Actions.Count - 1) As Task
        Dim i As Integer = 0
        For Each MyAction In Actions
            myTasks(i) = Task.Factory.StartNew(MyAction.Item1, MyAction.Item2)
            i += 1
        Next
        Interlocked.Add(m_ThreadedProcessCount, i)

        Thread.BeginThreadAffinity()
        Task.Factory.ContinueWhenAll(myTasks, Sub(CompletedTasks As Task())
                                                  Dim taskExceptions As New List(Of Exception)
                                                  Dim exceptionKeys As New List(Of String)
                                                  For Each Task In CompletedTasks
                                                      If Task.Exception IsNot Nothing Then
                                                          taskExceptions.Add(Task.Exception)
                                                          exceptionKeys.Add(Tormevo.Logging.Logs.TormevoUnhandledException.Log(Task.Exception))
                                                      End If
                                                  Next
                                                  If taskExceptions.Count > 0 Then
                                                      ErrorVM.DisplayException(Nothing, exceptionKeys, taskExceptions)
                                                  End If
                                                  ' It would be nice to be able to display a summary error message that all of the errors happened.
                                              End Sub)

        ' Since we want to wait for all of tasks are completes, we will wait for all tasks.
        Try
            ' WaitAll wraps task faults in an AggregateException, which is logged and rethrown to
            ' the caller. The same faults are also logged by the continuation, so a failure is
            ' logged twice.
            Task.WaitAll(myTasks)
        Catch ex As AggregateException
            ' This catch handles an AggregateException from WaitAll. The general catch handles any
            ' other exception WaitAll raises, for example the ArgumentException raised for an
            ' empty task array.
            Logs.TormevoUnhandledException.Log(ex)
            Throw
        Catch ex As Exception
            Logs.TormevoUnhandledException.Log(ex)
            Throw
        Finally
            'Release thread count
            Interlocked.Add(m_ThreadedProcessCount, -i)
        End Try
    End Sub

    'Method complete run of simple Action(of Object) tasks
    ' It will  block until  all tasks are complete or get an unhandled exception . Unhandled Exception will be thrown To caller.
    Public Sub StartAsynchronousTasksAndWait(ByVal ParamArray Actions() As Action)
        ' Parameterless counterpart of the overload above. The counter is again released in
        ' Finally, so it is restored whether WaitAll succeeds or throws.
        Dim myTasks(Actions.Count - 1) As Task
        Dim i As Integer = 0
        For Each MyAction In Actions
            myTasks(i) = Task.Factory.StartNew(MyAction)
            i += 1
        Next
        Interlocked.Add(m_ThreadedProcessCount, i)

        Thread.BeginThreadAffinity()
        Task.Factory.ContinueWhenAll(myTasks, Sub(CompletedTasks As Task())
                                                  Dim taskExceptions As New List(Of Exception)
                                                  Dim exceptionKeys As New List(Of String)
                                                  For Each Task In CompletedTasks
                                                      If Task.Exception IsNot Nothing Then
                                                          taskExceptions.Add(Task.Exception)
                                                          exceptionKeys.Add(Tormevo.Logging.Logs.TormevoUnhandledException.Log(Task.Exception))
                                                      End If
                                                  Next
                                                  If taskExceptions.Count > 0 Then
                                                      ErrorVM.DisplayException(Nothing, exceptionKeys, taskExceptions)
                                                  End If
                                                  ' It would be nice to be able to display a summary error message that all of the errors happened.
                                              End Sub)

        ' Since we want to wait for all of tasks are completes, we will wait for all tasks.
        Try
            Task.WaitAll(myTasks)
        Catch ex As AggregateException
            Logs.TormevoUnhandledException.Log(ex)
            Throw
        Catch ex As Exception
            Logs.TormevoUnhandledException.Log(ex)
            Throw ex
        Finally
            'Release thread count
            Interlocked.Add(m_ThreadedProcessCount, -i)
        End Try
    End Sub


    ''' <summary>
    ''' Accepts any IEnumerable, which is enumerated twice: once by Count and once by For Each. It
    ''' also runs an optional callback after the failures are reported and the counter is released.
    ''' </summary>
    Public Sub StartAsynchronousTasksWithCallBack(Actions As IEnumerable(Of Action), Optional ActionCompletCallBack As Action = Nothing)

        ' The sequence must return the same items in the same order on both enumerations, or the
        ' task array will not line up with what was started.
        Dim myTasks(Actions.Count - 1) As Task

        Dim i As Integer = 0
        For Each Action In Actions
            myTasks(i) = Task.Factory.StartNew(Action)
            i += 1
        Next
        Interlocked.Add(m_ThreadedProcessCount, i)
        Thread.BeginThreadAffinity()
        Task.Factory.ContinueWhenAll(myTasks, Sub(CompletedTasks)
                                                  Dim TaskExceptions As New List(Of Exception)
                                                  Dim ExceptionKeys As New List(Of String)
                                                  For Each Task In CompletedTasks
                                                      If Task.Exception IsNot Nothing Then
                                                          ExceptionKeys.Add(Tormevo.Logging.Logs.TormevoUnhandledException.Log(Task.Exception))
                                                          'Check in TaskError if the exception is a Communication exception and have already been handled by popup
                                                          'IF YES don't popup the error for CommunicationException  
                                                          'ELSE show error for other exceptions
                                                          Try
                                                              ' Faults that
                                                              ' RelayCommand.CommunicationExceptionAlert reports
                                                              ' as already handled are still logged, but they are
                                                              ' left out of the ErrorVM display. If that check
                                                              ' itself throws, the fault is displayed anyway.
                                                              If Not RelayCommand.CommunicationExceptionAlert(Task.Exception) Then
                                                                  TaskExceptions.Add(Task.Exception)
                                                              End If
                                                          Catch ex As Exception
                                                              'if any exception during IsCommunicationException check ,display the error
                                                              TaskExceptions.Add(Task.Exception)
                                                          End Try
                                                      End If
                                                  Next
                                                  If TaskExceptions.Count > 0 Then
                                                      ErrorVM.DisplayException(Nothing, ExceptionKeys, TaskExceptions)
                                                  End If
                                                  ' It would be nice to be able to display a summary error message that all of the errors happened.
                                                  Interlocked.Add(m_ThreadedProcessCount, -i)
                                                  ' The callback runs on the continuation's pool
                                                  ' thread, not on the UI dispatcher. It runs after
                                                  ' the counter has already been lowered, so
                                                  ' HasRunningTasks is False by then unless other
                                                  ' tasks are running.
                                                  If ActionCompletCallBack IsNot Nothing Then ActionCompletCallBack()
                                              End Sub)
        SuppressAsyncTaskWaitAllIgnoreErrors(myTasks)

    End Sub

    ''' <summary>
    ''' Blocks on the given tasks only when SuppressAsync is True, and discards any exception.
    ''' Failures still reach the log and the display through the continuation, which may run after
    ''' this method has returned.
    ''' </summary>
    Private Sub SuppressAsyncTaskWaitAllIgnoreErrors(ByVal taskList() As Task)
        If SuppressAsync Then
            Try
                Task.WaitAll(taskList)
            Catch ex As AggregateException
                ' Squelch error that happened in task or tasks.
            Catch ex As Exception
                ' Squelch error that happened in task or tasks but could not be wrapped in AggregateException
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Clears IsPageLoading and always returns True. Its signature lets it be used as a Func(Of
    ''' Boolean) callback.
    ''' </summary>
    Protected Function PageLoadingIsCompleteCallback() As Boolean

        IsPageLoading = False
        Return True
    End Function

    ''' <summary>
    ''' Handler attached only to a dispatcher created outside a running application. It throws the
    ''' dispatcher's exception again from inside the handler.
    ''' </summary>
    Private Sub DispatcherUnhandledException(sender As Object,
                                       e As DispatcherUnhandledExceptionEventArgs)
        Throw e.Exception
    End Sub

    ''' <summary>
    ''' Queues the action asynchronously with BeginInvoke and returns at once. Callers must not
    ''' expect the action to have run when Ui returns.
    ''' </summary>
    Public Sub Ui(ByVal action As Action)
        m_dispatcher.BeginInvoke(action)
    End Sub

    ''' <summary>
    ''' Shared flag read by SuppressAsyncTaskWaitAllIgnoreErrors. Setting it affects every instance
    ''' of every view model.
    ''' </summary>
    Public Shared Property SuppressAsync As Boolean
        Get
            Return _SuppressAsync
        End Get
        Set(value As Boolean)
            _SuppressAsync = value
        End Set
    End Property

    '=============================
#End Region

#Region " Validation "

#Region "IDataErrorInfo Members"

    ' Reports the full error string, it is defined in Object implementation
    Private ReadOnly Property [Error]() As String Implements IDataErrorInfo.[Error]
        Get
            ' Flattens every entry's messages, including those whose summary flag is False and
            ' whatever their MessageType. The result is Nothing when the dictionary holds no
            ' messages.
            Dim Errors = m_ValidationErrors.Values.SelectMany(Function(ValidationErrorList) ValidationErrorList.Item1.ToList)
            Return If(Errors.Count = 0, Nothing, String.Join(vbCrLf, Errors.ToArray))
        End Get
    End Property

    ''' <summary>
    ''' IDataErrorInfo indexer. A null or empty name returns the whole Error text. Otherwise it
    ''' returns the property's messages joined by newlines, followed by a line "MessageType:" and
    ''' the type name. For example, "Required" and "Too long" as Warning give "Required", "Too
    ''' long", "MessageType:Warning" on three lines.
    ''' </summary>
    Private ReadOnly Property PropertyError(ByVal PropertyName As String) As String Implements IDataErrorInfo.Item
        Get
            If ((String.IsNullOrEmpty(PropertyName))) Then
                Return [Error]
            Else
                If (m_ValidationErrors.Keys.Contains(PropertyName) AndAlso m_ValidationErrors(PropertyName).Item1.Count > 0) Then
                    Return If(m_ValidationErrors(PropertyName).Item1.Count > 0, (String.Join(Environment.NewLine, m_ValidationErrors(PropertyName).Item1.ToArray) & vbCrLf & "MessageType:" & m_ValidationErrors(PropertyName).Item2.ToString), String.Join(Environment.NewLine, m_ValidationErrors(PropertyName).Item1.ToArray))
                Else
                    ' A property with no entry, or with an empty message list, reports Nothing,
                    ' which the binding system reads as no error.
                    Return Nothing
                End If
            End If
        End Get
    End Property


#End Region

#Region "Defined Methods"

    ''' <summary>
    ''' Clears the entire list of errors on the ViewModel.
    ''' </summary>
    ''' <remarks>This should be called on creation of the ViewModel and within a conditional statement to determine if a save / submit / update transaction should be allowed.</remarks>
    Public Sub ClearAllValidationErrors()
        ' Does nothing when the dictionary is already empty, so no events are raised for a view
        ' model that has no errors.
        If (m_ValidationErrors.Count > 0) Then
            m_ValidationErrors.Clear()
            ' Called directly so this instance closes its summary and refreshes its lists even
            ' when ListenforErrorChanges has not subscribed it to the event.
            OnErrorListChanged(Me)
            EventService.GetEvent(Of VMErrorListChangedEvent).Publish(Me)
            RaisePropertyChanged("ValidationErrorSummary", "ValidationErrors", "IsValidationErrorSummaryVisible", "ErrorMessages", "WarningMessages", "InformationalMessages", "IsErrorsSeperatorVisible", "IsInformationSeperatorVisible")
        End If
    End Sub

    ''' <summary>
    ''' Clears the list of errors on the ViewModel for the specified property name.
    ''' </summary>
    ''' <param name="PropertyName">The name of the property from which to remove the list of errors.</param>
    ''' <remarks></remarks>
    Public Sub ClearValidationErrors(ByVal PropertyName As String)
        ' A name with no entry returns before any event, so calling this for unvalidated
        ' properties, as ProcessPropertyChanged does, costs nothing.
        If (Not m_ValidationErrors.Keys.Contains(PropertyName)) Then Exit Sub
        m_ValidationErrors.Remove(PropertyName)
        OnErrorListChanged(Nothing)
        EventService.GetEvent(Of VMErrorListChangedEvent).Publish(Me)
        RaisePropertyChanged("ValidationErrorSummary", "ValidationErrors", "IsValidationErrorSummaryVisible", "ErrorMessages", "WarningMessages", "InformationalMessages", "IsErrorsSeperatorVisible", "IsInformationSeperatorVisible")
    End Sub

    ''' <summary>
    ''' Clears the errors of every property on the ViewModel.
    ''' </summary>
    Public Sub ClearValidationErrors()
        ClearAllValidationErrors()
    End Sub


    Public Sub AddValidationError(ByVal PropertyName As String, ByVal ExceptionThrown As Exception)
        ' Resolves the property by name through FindProperty, so that a
        ' DescriptiveTypeExceptionMessageAttribute on it can supply the message text.
        Dim PropertyThatThrewException As PropertyInfo = FindProperty(Me.GetType, PropertyName)
        Dim TypeExceptionMessage As DescriptiveTypeExceptionMessageAttribute = FindAttribute(Of DescriptiveTypeExceptionMessageAttribute)(PropertyThatThrewException, GetType(DescriptiveTypeExceptionMessageAttribute))
        If TypeExceptionMessage IsNot Nothing Then
            AddValidationError(PropertyName, TypeExceptionMessage.DescriptiveTypeExceptionMessage, MessageType.Erratum)
        Else
            ' Without the attribute, a generic message naming the property is recorded as an
            ' Erratum. The exception itself does not affect the text.
            AddValidationError(PropertyName, "Please enter a valid value for " & PropertyName, MessageType.Erratum)
        End If
        EventService.GetEvent(Of VMErrorListChangedEvent).Publish(Me)
    End Sub
    ''' <summary>
    ''' Adds an error message to the list of validation errors for the specified property name. If the error message already exists, a duplicate will NOT be added.
    ''' </summary>
    ''' <param name="PropertyName">The name of the property whose list of errors to modify.</param>
    ''' <param name="ErrorMessage">The validation error message to be added to the list of validation errors.</param>
    ''' <remarks></remarks>
    Public Sub AddValidationError(ByVal PropertyName As String, ByVal ErrorMessage As String, Optional ByVal MessageType As MessageType = MessageType.Erratum)
        ' The first message for a property creates its entry with the given type and the summary
        ' flag set to True.
        If (Not m_ValidationErrors.Keys.Contains(PropertyName)) Then
            m_ValidationErrors.Add(PropertyName, New Tuple(Of List(Of String), MessageType, Boolean)(New List(Of String) From {ErrorMessage}, MessageType, True))
        Else
            ' Make certain that we aren't adding a duplicate error.
            If (m_ValidationErrors(PropertyName).Item1.Contains(ErrorMessage)) Then
                ' A message already present for the property is ignored, and no events are raised.
                Exit Sub
            Else
                m_ValidationErrors(PropertyName).Item1.Add(ErrorMessage)
                'Check if property Message need to be changed to new validation type
                If MessageType <> Tormevo.Clinic.ViewModel.MessageType.ClearValidation Then
                    ' The latest type replaces the stored one for all of the property's messages.
                    ' For example, adding "Required" as Erratum and then "Check value" as Warning
                    ' leaves both messages as Warning, so neither is counted by ErrorMessages or
                    ' IsValid. A ClearValidation type never replaces the stored one.
                    If m_ValidationErrors(PropertyName).Item2 <> MessageType Then
                        Dim PropertyMessages As List(Of String) = m_ValidationErrors(PropertyName).Item1
                        m_ValidationErrors.Remove(PropertyName)
                        ' Re-adding the entry resets the summary flag to True, even if the earlier
                        ' entry had hidden its messages.
                        m_ValidationErrors.Add(PropertyName, New Tuple(Of List(Of String), MessageType, Boolean)(PropertyMessages, MessageType, True))
                    End If
                End If
            End If
        End If
        EventService.GetEvent(Of VMErrorListChangedEvent).Publish(Me)
        RaisePropertyChanged("ValidationErrorSummary", "ValidationErrors", "ErrorMessages", "WarningMessages", "InformationalMessages", "IsErrorsSeperatorVisible", "IsInformationSeperatorVisible")
    End Sub

    ''' <summary>
    ''' Like the overload above, but it also sets whether the property's messages appear in
    ''' ValidationErrors.
    ''' </summary>
    Public Sub AddValidationError(ByVal PropertyName As String, ByVal ErrorMessage As String, ByVal DisplayMessageInValidationErrorSummary As Boolean, Optional ByVal MessageType As MessageType = MessageType.Erratum)
        If (Not m_ValidationErrors.Keys.Contains(PropertyName)) Then
            ' A new entry takes both the caller's type and the caller's display flag, so a False
            ' flag keeps the message out of ErrorMessages and therefore out of IsValid.
            m_ValidationErrors.Add(PropertyName, New Tuple(Of List(Of String), MessageType, Boolean)(New List(Of String) From {ErrorMessage}, MessageType, DisplayMessageInValidationErrorSummary))
        Else
            ' Make certain that we aren't adding a duplicate error.
            If (m_ValidationErrors(PropertyName).Item1.Contains(ErrorMessage)) Then
                Exit Sub
            Else
                m_ValidationErrors(PropertyName).Item1.Add(ErrorMessage)
                'Check if property Message need to be changed to new validation type
                If (MessageType <> Tormevo.Clinic.ViewModel.MessageType.ClearValidation AndAlso m_ValidationErrors(PropertyName).Item2 <> MessageType) OrElse DisplayMessageInValidationErrorSummary = False Then
                    ' The entry is rebuilt when the type changes or when the caller passes False.
                    ' A True flag with an unchanged type leaves a stored False in place. For
                    ' example, an Erratum entry hidden earlier stays hidden when a second Erratum
                    ' message is added with True.
                    Dim PropertyMessages As List(Of String) = m_ValidationErrors(PropertyName).Item1
                    m_ValidationErrors.Remove(PropertyName)
                    m_ValidationErrors.Add(PropertyName, New Tuple(Of List(Of String), MessageType, Boolean)(PropertyMessages, MessageType, DisplayMessageInValidationErrorSummary))
                End If
            End If
        End If
        EventService.GetEvent(Of VMErrorListChangedEvent).Publish(Me)
        RaisePropertyChanged("ValidationErrorSummary", "ValidationErrors", "ErrorMessages", "WarningMessages", "InformationalMessages", "IsErrorsSeperatorVisible", "IsInformationSeperatorVisible")
    End Sub

    ''' <summary>
    ''' Gets a Boolean value indicating whether or not the ViewModel has any active errors.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            ' Counts only Erratum messages whose entries are shown in the summary. Warnings,
            ' informational messages and hidden errors leave the view model valid.
            If ErrorMessages.Count = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    'Property returns true if view model has warnings
    Public ReadOnly Property HasWarnings As Boolean
        Get
            ' Like IsValid, this only sees messages whose entries have their summary flag set.
            If WarningMessages.Count = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets a Boolean value indicating whether or not a validation requirement has been violated on the given property.
    ''' </summary>
    ''' <param name="PropertyName">The name of the property to validate.</param>
    Public Function HasBeenValidated(ByVal PropertyName As String) As Boolean
        ' True whenever the property has an entry. Entries are only ever created with one message,
        ' so in practice this matches HasError.
        Return m_ValidationErrors.Keys.Contains(PropertyName)
    End Function

    ''' <summary>
    ''' Gets a Boolean value indicating whether or not a validation requirement has been violated on the given property.
    ''' </summary>
    ''' <param name="PropertyName">The name of the property to validate.</param>
    ''' <remarks>This method should determine if a ValidationException was thrown by a proxy call.</remarks>
    Public Function HasError(ByVal PropertyName As String) As Boolean
        ' Checks the raw dictionary, so it also reports messages that are hidden from the summary
        ' lists.
        Return m_ValidationErrors.Keys.Contains(PropertyName) AndAlso m_ValidationErrors(PropertyName).Item1.Count > 0
    End Function

    ''' <summary>
    ''' Gets an instance of Dictionary(Of String, List(Of String)) containing the complete list of errors on the ViewModel.
    ''' </summary>
    Public Overridable ReadOnly Property ValidationErrors() As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            ' Keeps entries whose summary flag is set and whose list is not empty, then pairs each
            ' message with its entry's type. The query is deferred, so each enumeration reads the
            ' dictionary as it stands at that moment.
            Return m_ValidationErrors.Values.Where(Function(_E) (_E.Item3 AndAlso (_E.Item1 IsNot Nothing AndAlso _E.Item1.Count > 0))).SelectMany(Function(_E) _E.Item1, Function(_E, _Msg) New Tuple(Of String, MessageType)(_Msg, _E.Item2))
        End Get

    End Property
    Public ReadOnly Property ErrorMessages() As IEnumerable(Of String)
        Get
            ' Each of the three message lists filters ValidationErrors by one MessageType.
            ' Messages of any other type, such as ClearValidation, appear in none of them.
            Return ValidationErrors.Where(Function(_Error) _Error.Item2 = MessageType.Erratum).Select(Function(_Error) _Error.Item1)
        End Get
    End Property
    Public ReadOnly Property WarningMessages() As IEnumerable(Of String)
        Get
            Return ValidationErrors.Where(Function(_Error) _Error.Item2 = MessageType.Warning).Select(Function(_Error) _Error.Item1)
        End Get
    End Property
    Public ReadOnly Property InformationalMessages() As IEnumerable(Of String)
        Get
            Return ValidationErrors.Where(Function(_Error) _Error.Item2 = MessageType.Informational).Select(Function(_Error) _Error.Item1)
        End Get
    End Property
    Public ReadOnly Property IsErrorsSeperatorVisible As Boolean
        Get
            ' True whenever at least one of the error or warning lists is empty. For example, 2
            ' errors and 0 warnings give True, while 1 error and 1 warning give False.
            Return ErrorMessages.Count = 0 OrElse WarningMessages.Count = 0
        End Get
    End Property
    Public ReadOnly Property IsInformationSeperatorVisible As Boolean
        Get
            ' False only when informational messages exist alongside at least one error or
            ' warning. With no informational messages, or with informational messages only, it is
            ' True.
            Return InformationalMessages.Count = 0 OrElse (InformationalMessages.Count <> 0 AndAlso ErrorMessages.Count = 0 AndAlso WarningMessages.Count = 0)
        End Get
    End Property


    ''' <summary>
    ''' Gets a Boolean value indicating whether or not the validation popup should be visible.
    ''' </summary>
    ''' <remarks>This is mainly used to coordinate the actions of the ViewModel. This property can be used to restrict command execution or prohibit the triggering of events.</remarks>
    Public Property IsValidationErrorSummaryVisible() As Boolean
        Get
            Return m_IsValidationErrorSummaryVisible
        End Get
        Set(ByVal value As Boolean)
            ' Opening or closing the summary also opens or closes the popup.
            ' OnMinimizeValidationErrorSummary is the only path in this class that hides the popup
            ' while the summary stays active.
            m_IsValidationErrorSummaryVisible = value
            ShowValidationErrorSummaryPopup = value
            RaisePropertyChanged("IsValidationErrorSummaryVisible")
            ' Publishes a null data context on every assignment. The minimize command publishes a
            ' view model through the same event instead.
            EventService.GetEvent(Of RelayErrorSummaryDataContext).Publish(Nothing)
        End Set
    End Property

    Private m_ShowValidationErrorSummaryPopup As Boolean
    Public Property ShowValidationErrorSummaryPopup() As Boolean
        Get
            Return m_ShowValidationErrorSummaryPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowValidationErrorSummaryPopup = value
            RaisePropertyChanged("ShowValidationErrorSummaryPopup")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Hook for subclasses to add their save-time errors. ValidateChildViewModel calls it on a
    ''' child right after clearing the child's errors.
    ''' </summary>
    Public Overridable Sub CheckPreSaveValidation()
        'Default behavior is do nothing.
    End Sub
#End Region

#Region "PageIsDirty Attstribute"

    ''' <summary>
    ''' Publishes the dirty value on two events. The PageIsDirty setter calls it on every
    ''' assignment.
    ''' </summary>
    Public Sub TriggerPageIsDirtyDisplay(ByVal value As Boolean)
        EventService.GetEvent(Of UpdateSelectedParticipantDirtyIndicator).Publish(value)
        EventService.GetEvent(Of SetContentPageIsDirtyEvent).Publish(value)
    End Sub

    ''' <summary>
    ''' Goes through the overridable property rather than the field, so subclass overrides and the
    ''' dirty events still run.
    ''' </summary>
    Protected Sub SetPageDirty(ByVal value As Boolean)
        PageIsDirty = value
    End Sub

    ''' <summary>
    ''' Whether the signed-in user may change what the permission covers (see SecurityManager).
    ''' </summary>
    Protected Shared Function HasUpdateAccess(ByVal PermissionCode As Integer, Optional ByVal BusinessLogicValue As Boolean = True) As Boolean
        ' Shared pass-through to SecurityManager, so subclasses can check other permission codes
        ' without an instance.
        Return SecurityManager.HasUpdateAccess(PermissionCode, BusinessLogicValue)
    End Function

#End Region


#Region "ICommand"

    Public ReadOnly Property NavigateBackCommand As ICommand
        Get
            ' Each read of a command property builds a new RelayCommand around the handler, so no
            ' command instance is shared between reads.
            Return New RelayCommand(AddressOf OnNavigateBack)
        End Get
    End Property

    Private Sub OnNavigateBack(ByVal param As Object)
        ' Publishes a navigation request with a False payload. The command parameter is not used.
        EventService.GetEvent(Of NavigateBackEvent).Publish(False)
    End Sub

    Public ReadOnly Property NavigateForwardCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnNavigateForward)
        End Get
    End Property

    Private Sub OnNavigateForward(ByVal param As Object)
        EventService.GetEvent(Of NavigateForwardEvent).Publish(False)
    End Sub


    Public ReadOnly Property MinimizeValidationErrorSummaryCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnMinimizeValidationErrorSummary)
        End Get
    End Property

    Public Sub OnMinimizeValidationErrorSummary(ByVal value As Object)
        ' The command parameter must be a ViewModelBase or Nothing, or CType throws. The summary
        ' stays active while only the popup is hidden, and the given view model is published as
        ' the summary's data context.
        Dim ErrorSummaryViewModel As ViewModelBase = CType(value, ViewModelBase)
        ShowValidationErrorSummaryPopup = False
        EventService.GetEvent(Of RelayErrorSummaryDataContext).Publish(ErrorSummaryViewModel)
    End Sub

    Public ReadOnly Property CleanCommand As ICommand Implements IWashable.CleanCommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' The clean command reaches Clean through CancelEdit, so an override of Clean decides what
    ''' cancelling does.
    ''' </summary>
    Public Sub OnCancel(ByVal param As Object)
        CancelEdit()
    End Sub

    ''' <summary>
    ''' Handles both direct calls and the VMErrorListChangedEvent subscription. The parameter is
    ''' ignored, and the checks always look at this instance.
    ''' </summary>
    Private Sub OnErrorListChanged(ByVal param As Object)
        Try
            ' Once no shown messages remain, an open summary is closed. Otherwise, when the
            ' summary is active but its popup is minimized, the footer count is told to refresh
            ' instead.
            If ValidationErrors.Count = 0 AndAlso m_IsValidationErrorSummaryVisible = True Then
                IsValidationErrorSummaryVisible = False
            ElseIf ShowValidationErrorSummaryPopup = False AndAlso IsValidationErrorSummaryVisible = True Then
                'no popup show - but has activated error summary
                EventService.GetEvent(Of UpdateErrorsCountInFooter).Publish(False)
            End If
            ' The refresh is wrapped so that any exception raised by property-change listeners is
            ' swallowed rather than reaching the publisher.
            RaisePropertyChanged("ValidationErrors", "IsValidationErrorSummaryVisible", "ErrorMessages", "WarningMessages", "InformationalMessages", "IsErrorsSeperatorVisible", "IsInformationSeperatorVisible")
        Catch ex As Exception
            'ignore warning or errors if level-3 contents wont support PropertyChanged
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Validates a telephone number based on the following rules: first digit cannot be 0 or 1, area code cannot begin with 1.
    ''' </summary>
    ''' <param name="Number">The telephone number to validate.</param>
    Private Sub ValidateTelephoneNumber(ByVal Number As String)
        If Not Number.Length = 10 Then Exit Sub

        If Number.Substring(0, 1) = "0" OrElse Number.Substring(0, 1) = "1" Then Return
        Dim AreaCode As String = Number.Substring(0, 3)
    End Sub

#Region "Popup Message Box"

    Private m_MessageBoxVM As MessageBoxVM
    ''' <summary>
    ''' Setting it raises PropertyChanged, so a view bound to MessageBoxVM picks up an instance
    ''' created lazily by ShowMessageBox.
    ''' </summary>
    Public Property MessageBoxVM As MessageBoxVM
        Get
            Return m_MessageBoxVM
        End Get
        Set(ByVal value As MessageBoxVM)
            m_MessageBoxVM = value
            RaisePropertyChanged("MessageBoxVM")
        End Set
    End Property
    Public Sub ShowMessageBox(ByVal messageText As String,
                              ByVal messageBoxTitle As String,
                              ByVal button As MessageBoxButton,
                              ByVal icon As MessageBoxImage,
                              ByVal callback As MessageBoxVM.AButtonPressedEventHandler,
                              Optional ByVal isAppModal As Boolean = False)
        ' The instance is created on first use and then reused. Settings written by one call stay
        ' on it for later calls unless they are overwritten.
        If m_MessageBoxVM Is Nothing Then Me.MessageBoxVM = New MessageBoxVM
        Me.MessageBoxVM.IsApplicationModal = isAppModal
        m_MessageBoxVM.Show(messageText, messageBoxTitle, button, icon, callback)
    End Sub
    ''' <summary>
    ''' Also forwards a parameter to the box and sets the focus-reset option. The shorter overload
    ''' does not reset that option, so a True set here stays in effect for later boxes shown through
    ''' it.
    ''' </summary>
    Public Sub ShowMessageBox(ByVal messageText As String,
                              ByVal messageBoxTitle As String,
                              ByVal button As MessageBoxButton,
                              ByVal icon As MessageBoxImage,
                              ByVal passedParam As Object,
                              ByVal callback As MessageBoxVM.AButtonPressedEventHandler,
                              Optional ByVal isAppModal As Boolean = False,
                              Optional ByVal resetFocusToDefaultElementOnClose As Boolean = False)
        If m_MessageBoxVM Is Nothing Then Me.MessageBoxVM = New MessageBoxVM
        Me.MessageBoxVM.ResetFocusToDefaultElementOnClose = resetFocusToDefaultElementOnClose
        Me.MessageBoxVM.IsApplicationModal = isAppModal
        m_MessageBoxVM.Show(messageText, messageBoxTitle, button, icon, passedParam, callback)
    End Sub
    ''' <summary>The message box under its header (the title).</summary>
    Public Sub ShowHeaderedMessageBox(ByVal header As String, ByVal messageText As String, ByVal button As MessageBoxButton, ByVal icon As MessageBoxImage, ByVal callback As MessageBoxVM.AButtonPressedEventHandler)
        ' The header becomes the box title. No parameter is passed, and the box is not
        ' application-modal.
        ShowMessageBox(messageText, header, button, icon, callback)
    End Sub
#End Region

#Region "Status Message"
    ''' <summary>
    ''' Publishes the text as an Informational status message. Use the overload below to choose
    ''' another type.
    ''' </summary>
    Public Sub PostStatusMessage(ByVal Message As String)
        Dim StatusMessage As StatusMessageEventArgs = New StatusMessageEventArgs(Message, StatusMessageTypeEnum.Informational)
        EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(StatusMessage)
    End Sub
    Public Sub PostStatusMessage(ByVal Message As String, ByVal StatusMessageType As StatusMessageTypeEnum)
        Dim StatusMessage As StatusMessageEventArgs = New StatusMessageEventArgs(Message, StatusMessageType)
        EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(StatusMessage)
    End Sub
#End Region

#Region " Class Events "

#Region "Measurement Standard"

    ''' <summary>
    ''' Stored inverted in UserSettings.IsMetricShared. Standard means not metric, so setting True
    ''' stores False there, then notifies and publishes the standard value.
    ''' </summary>
    Public Overridable Property IsMeasurementStandard() As Boolean
        Get
            Return Not UserSettings.IsMetricShared
        End Get
        Set(ByVal value As Boolean)
            UserSettings.IsMetricShared = Not value
            RaisePropertyChanged("IsMeasurementStandard")
            EventService.GetEvent(Of IsMeasurementStandardChangeEvent).Publish(value)
        End Set
    End Property

#End Region

    Public Event PageLoaded()

    ''' <summary>
    ''' Raises PageLoaded first, and only then announces PageIsReadOnly, so bindings re-read that
    ''' flag after the handlers have run.
    ''' </summary>
    Public Sub RaisePageLoadedEvent()
        RaiseEvent PageLoaded()
        RaisePropertyChanged("PageIsReadOnly")
    End Sub


#End Region


    ''' <summary>
    ''' Overridable hook with an empty base body.
    ''' </summary>
    Public Overridable Sub Unload()

    End Sub

    ''' <summary>
    ''' Setting PageTitle through the property also publishes it. IsPageLoading stays True until
    ''' PageLoadingIsCompleteCallback clears it.
    ''' </summary>
    Protected Sub End_Initialize(ByVal PageTitle As String)
        Me.PageTitle = PageTitle
        IsPageLoading = True
    End Sub

    ''' <summary>
    ''' Takes the display name from AppUser's selection for the given context, and publishes it
    ''' through SelectedLocationName. Any other context leaves the name unchanged.
    ''' </summary>
    Public Sub SetLocationName(ByVal Context As LocationContext)
        If Context = LocationContext.StateAgency Then
            SelectedLocationName = AppUser.SelectedStateAgency.StateAgencyName
        ElseIf Context = LocationContext.LocalAgency Then
            SelectedLocationName = AppUser.SelectedLocalAgency.LocalAgencyName
        ElseIf Context = LocationContext.Clinic Then
            SelectedLocationName = AppUser.SelectedClinicLocation.ClinicName
        End If
    End Sub

    ''' <summary>
    ''' Called from VIEW syncing ViewModel toAr validated via Child's Parent-DateSourceContext
    ''' </summary>
    ''' <param name="ChildViewModel"></param>
    Public Sub ValidateChildViewModel(ByVal ChildViewModel As ViewModelBase)
        ' On a read-only page the child's errors are only cleared and nothing is copied. Otherwise
        ' the child is re-validated and its messages are merged in.
        If Not PageIsReadOnly Then
            ' Skips a null child and this instance itself, because clearing its own errors before
            ' copying would copy nothing.
            If ChildViewModel IsNot Nothing AndAlso Not ChildViewModel Is Me AndAlso ChildViewModel.m_ValidationErrors IsNot Nothing Then
                ' Clearing first and then running the child's CheckPreSaveValidation leaves the
                ' child holding only its current save-time errors.
                ChildViewModel.ClearAllValidationErrors()
                ChildViewModel.CheckPreSaveValidation()
                ' The parent's own entries are not cleared. Messages it already has are skipped as
                ' duplicates by AddValidationError.
                For Each MemberElement As KeyValuePair(Of String, Tuple(Of List(Of String), MessageType, Boolean)) In ChildViewModel.m_ValidationErrors
                    Dim PropertyName As String = MemberElement.Key
                    Dim MemberElementValidation As Tuple(Of List(Of String), MessageType, Boolean) = MemberElement.Value
                    For Each Msg As String In MemberElementValidation.Item1
                        ' Copies each message with the child's type and summary flag through the
                        ' four-argument overload. This publishes the change event and raises
                        ' property changes once per message.
                        AddValidationError(PropertyName, Msg, MemberElementValidation.Item3, MemberElementValidation.Item2)
                    Next
                Next
            End If
        ElseIf ChildViewModel IsNot Nothing Then
            ' On a read-only page the child's errors are still cleared, which also publishes the
            ' error-list event for the child.
            ChildViewModel.ClearAllValidationErrors()
        End If
    End Sub


#Region "Changes to parent VM"

    Public Event ItemEndEdit(ByVal value As ViewModelBase)

    Public Overridable Sub BeginEdit()
        IsEditing = True
    End Sub

    Public Sub CancelEdit()
        Clean()
    End Sub

    ''' <summary>
    ''' IsEditing is cleared before ItemEndEdit is raised, so handlers see the item as no longer
    ''' editing.
    ''' </summary>
    Public Overridable Sub EndEdit()
        IsEditing = False
        RaiseEvent ItemEndEdit(Me)
    End Sub

    Public Overridable Sub Clean() Implements IWashable.Clean
        ' The dirty flag is written only when it is set, because every assignment republishes the
        ' dirty events even when the value does not change.
        If PageIsDirty Then PageIsDirty = False
        ClearAllValidationErrors()
    End Sub

#End Region


#Region "Check for Alerts"
    Private m_AlertsFlowVM As FamilyAlertsFlow
    Public Property AlertsFlowVM As FamilyAlertsFlow
        Get
            Return m_AlertsFlowVM
        End Get
        Set(value As FamilyAlertsFlow)
            m_AlertsFlowVM = value
        End Set
    End Property
    Public Sub CheckforAlerts()
        If ParticipantServicesNavigationManager.Current.CurrentFamily IsNot Nothing Then
            Dim currentFamilyId As Integer = ParticipantServicesNavigationManager.Current.CurrentFamily.ID
            ' A new alerts flow is built for the current family each time, replacing the old one
            ' even when it finds no alerts.
            m_AlertsFlowVM = New FamilyAlertsFlow(currentFamilyId)
            ' The popup is flagged and bindings are notified only when the family has at least one
            ' alert.
            If Not m_AlertsFlowVM.AlertsList Is Nothing AndAlso m_AlertsFlowVM.AlertsList.Count > 0 Then
                m_AlertsFlowVM.ShowPopup = True
                RaisePropertyChanged("AlertsFlowVM")
            End If
        End If
    End Sub

#End Region

#Region "Auto Log off"
    Protected Sub InitiateAutoLogoff()
        Dim timeoutPeriodInMinutes As Integer = 20
        ' The timeout comes from AppUser.SecurityConfiguration and is handed to the shared
        ' AutoLogOffHelper before the helper is started.
        timeoutPeriodInMinutes = AppUser.SecurityConfiguration.TimeoutPeriodInMinutes
        AutoLogOffHelper.AutoLogOffTimeInMinutes = timeoutPeriodInMinutes
        ' The handlers are Shared methods, so these subscriptions hold no reference to this
        ' instance. Each call adds them again, and StopAutoLogoff removes one of each per call.
        AddHandler AutoLogOffHelper.InitiateAutoLogOffEvent, AddressOf AutoLogOff
        AddHandler AutoLogOffHelper.InitiateAutoLogOffWarningEvent, AddressOf AutoLogOffWarning
        AutoLogOffHelper.StartAutoLogoffOption()
    End Sub

    Protected Sub StopAutoLogoff()
        RemoveHandler AutoLogOffHelper.InitiateAutoLogOffEvent, AddressOf AutoLogOff
        RemoveHandler AutoLogOffHelper.InitiateAutoLogOffWarningEvent, AddressOf AutoLogOffWarning
        AutoLogOffHelper.StopAutoLogoffOption()
    End Sub

    ''' <summary>
    ''' Marks the timeout on NavigationManager before publishing the navigation, so handlers of the
    ''' navigation event can read SystemTimeOutOccured.
    ''' </summary>
    Private Shared Sub AutoLogOff()
        'Code to perform log-out
        NavigationManager.SystemTimeOutOccured = True
        EventService.GetEvent(Of ApplicationTimeOutNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "LoginView"})
    End Sub

    ''' <summary>
    ''' Runs from the helper's warning event. It builds the prompt text from WarningMessageTime
    ''' before switching to the UI thread.
    ''' </summary>
    Private Shared Sub AutoLogOffWarning()
        EventService.GetEvent(Of AutoLogOffWarningDisplayed).Publish(False)
        Dim msg As String = String.Format(StringTable.NavigationManager.MessageBoxPrompt.ApplicationTimeoutWarningMessage, AutoLogOffHelper.WarningMessageTime)
        ' Invoke blocks the raising thread until the prompt has been set up on the UI thread, not
        ' until the user answers it.
        Shell.UIDispatcher.Invoke(New Action(Sub()
                                                 Dim CurrentViewModel As ViewModelBase = Nothing
                                                 If Shell.CurrentPayLoad IsNot Nothing Then
                                                     If Shell.CurrentPayLoad.DataContext IsNot Nothing Then
                                                         ' The current page's DataContext must be a
                                                         ' ViewModelBase or Nothing, or CType throws. With no
                                                         ' current payload or DataContext, no warning is
                                                         ' shown.
                                                         CurrentViewModel = CType(Shell.CurrentPayLoad.DataContext, ViewModelBase)
                                                     End If
                                                 End If
                                                 If CurrentViewModel IsNot Nothing Then
                                                     CurrentViewModel.ShowMessageBox(msg, StringTable.NavigationManager.MessageBoxPrompt.ApplicationTimeoutWarningTitle, MessageBoxButton.OK, MessageBoxImage.Warning,
                                                                                Sub(Args)
                                                                                    ' Only an OK answer restarts the log-off timer,
                                                                                    ' announces that the warning closed, and calls
                                                                                    ' DataEncode on the family data service.
                                                                                    If (Args.Result = MessageBoxResult.Ok) Then
                                                                                        AutoLogOffHelper.ResetLogoffTimer()
                                                                                        EventService.GetEvent(Of AutoLogOffWarningClosed).Publish(Nothing)
                                                                                        Dim service As IFamilyDataSvc = DataServicesFactory.GetFamilyDataservice
                                                                                        Dim result = service.DataEncode("RefreshToken")
                                                                                    End If
                                                                                End Sub, True)
                                                 End If
                                             End Sub))
    End Sub
#End Region

#Region "Validation Extensions"

    ''' <summary>
    ''' Uses the same filtered lists as IsValid and HasWarnings, so messages hidden from the summary
    ''' count for neither.
    ''' </summary>
    Public ReadOnly Property HasErrorsOrWarnings As Boolean
        Get
            Return HasErrors OrElse HasWarnings
        End Get
    End Property

    Public ReadOnly Property HasErrors As Boolean
        Get
            Return Not IsValid
        End Get
    End Property

    ''' <summary>
    ''' True while a user is signed in only to check clinics out to or in from an offline server
    ''' (the data-sync sign-in); screens then treat their edits as unsaved until the sync ends.
    ''' </summary>
    Public Shared Property IsDataSyncLoginActive As Boolean

    Public ReadOnly Property HasValidationErrors As Boolean
        Get
            Return HasErrors
        End Get
    End Property
    ''' <summary>
    ''' Returns the Error text, which joins every stored message. That text can include warnings and
    ''' hidden messages that HasErrors does not count.
    ''' </summary>
    Public ReadOnly Property ValidationErrorSummary() As String
        Get
            Return [Error]
        End Get
    End Property

    Public ReadOnly Property ValidationWarningSummary() As String
        Get
            ' Joins only the warnings shown in the summary, using CRLF, and returns Nothing when
            ' there are none.
            Dim Warnings = WarningMessages
            Return If(Not Warnings.Any, Nothing, String.Join(vbCrLf, Warnings))
        End Get
    End Property

#End Region

#Region "Property Changed Validation"

    Public Event PropertyChangedValidate(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

    Protected Overridable Sub OnPropertyChangedValidate(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChangedValidate(Me, e)
    End Sub

    ''' <summary>
    ''' Overload that marks the page dirty after revalidating the named properties.
    ''' </summary>
    Public Sub ProcessPropertyChanged(ByVal ParamArray PropertyNames As String())
        ProcessPropertyChanged(True, PropertyNames)
    End Sub
    Public Sub ProcessPropertyChanged(ByVal AutomaticallySetPageIsDirty As Boolean, ByVal ParamArray PropertyNames As String())
        ' A null or empty name list returns at once, without validating or marking the page dirty.
        If (PropertyNames Is Nothing OrElse PropertyNames.Count <= 0) Then Exit Sub
        For Each PropertyName As String In PropertyNames
            ' Each property's old messages are removed before PropertyChangedValidate is raised,
            ' so handlers start from a clean entry and add only current problems. For example,
            ' ProcessPropertyChanged("Weight") drops the old Weight messages, and a handler can
            ' then add "Required" again.
            ClearValidationErrors(PropertyName)
            ' Calls the overridable raiser, so subclasses can validate in an override as well as
            ' through the event.
            OnPropertyChangedValidate(New PropertyChangedEventArgs(PropertyName))
        Next PropertyName
        If AutomaticallySetPageIsDirty Then PageIsDirty = True
        ' An open summary closes only once no shown errors and no shown warnings remain.
        ' Informational messages alone let it close.
        If Me.IsValid AndAlso IsValidationErrorSummaryVisible AndAlso Not Me.HasWarnings Then
            Me.IsValidationErrorSummaryVisible = False
        End If
        ' Bindings on the named properties are notified last, after their validation has been
        ' redone.
        RaisePropertyChanged(PropertyNames)
    End Sub

    Public Function ValidateProperties(ByVal ParamArray PropertyNames As String()) As Boolean
        Return ValidateProperties(True, PropertyNames)
    End Function
    ''' <summary>
    ''' Runs the same revalidation without marking the page dirty. It returns IsValid, so a property
    ''' with only warnings still returns True, although the warnings can still open the summary.
    ''' </summary>
    Public Function ValidateProperties(ByVal AutomaticallyShowValidationSummaryPopup As Boolean, ByVal ParamArray PropertyNames As String()) As Boolean
        ProcessPropertyChanged(False, PropertyNames)
        ' Opens the summary for warnings as well as errors when the flag is set. It never closes
        ' it here.
        If AutomaticallyShowValidationSummaryPopup AndAlso (HasErrors OrElse HasWarnings) Then
            IsValidationErrorSummaryVisible = True
        End If
        Return IsValid
    End Function

    ''' <summary>
    ''' Unlike the IDataErrorInfo indexer, this returns all of the property's messages regardless of
    ''' the summary flag, joined by CRLF with no type line. It returns an empty string, not Nothing,
    ''' when there are none.
    ''' </summary>
    Public Function GetPropertyValidationMessages(ByVal PropertyName As String) As String
        If (m_ValidationErrors.ContainsKey(PropertyName) AndAlso m_ValidationErrors(PropertyName).Item1.Count > 0) Then
            Dim ValidationRules = From m In m_ValidationErrors Where m.Key = PropertyName
            ' Dictionary keys are unique, so the query matches at most one entry, and the
            ' ContainsKey check above guarantees that it finds one.
            Dim allMessages As List(Of String) = ValidationRules.Select(Function(m) m.Value.Item1).FirstOrDefault.ToList()
            Return String.Join(vbCrLf, allMessages)
        Else
            Return String.Empty
        End If
    End Function
#End Region

#Region "RaiseRowValidationPropertiesChanged"

    ''' <summary>
    ''' Refreshes the summary-related properties in one call. It is overridable, so a subclass can
    ''' add its own names.
    ''' </summary>
    Public Overridable Sub RaiseRowValidationPropertiesChanged()
        RaisePropertyChanged("HasErrors", "ValidationErrorSummary", "HasWarnings", "ValidationWarningSummary", "HasErrorsOrWarnings", "IsValidationErrorSummaryVisible")
    End Sub
#End Region

#Region "Event method helper"
    ''' <summary>
    ''' Expects the command parameter to be an Object array of at least two elements, and returns
    ''' the first one as the sender. A single-element array or any other object gives Nothing.
    ''' </summary>
    Protected Function GetEventSender(Parameters As Object) As Object
        If TypeOf Parameters Is Object() Then
            Dim eventParams = DirectCast(Parameters, Object())
            If eventParams.Count > 1 Then Return eventParams(0)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Scans an Object array for the first element of type T. A non-array parameter or no match
    ''' returns Nothing, which is T's default value.
    ''' </summary>
    Protected Function GetEventArguments(Of T)(Parameters As Object) As T
        If TypeOf Parameters Is Object() Then
            Dim eventParams = DirectCast(Parameters, Object())
            For Each arg In eventParams
                If TypeOf arg Is T Then
                    Return DirectCast(arg, T)
                End If
            Next
        End If
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' True while the navigation manager is navigating back from this page and asks whether to
    ''' save it; a page may report itself dirty meanwhile so the question is asked.
    ''' </summary>
    Public Property IsNavigateBackInProgress As Boolean

End Class
