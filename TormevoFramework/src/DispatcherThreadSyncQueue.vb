''' <summary>
''' This class is used to make sure that synchronization of events or procesess is done in correct order.
''' </summary>
''' <remarks></remarks>
Public Class DispatcherThreadSyncQueue

#Region "class level variables"

    ''' <summary>
    ''' Represents the main dispatcher.
    ''' </summary>
    ''' <remarks>
    ''' Usings dispatcher for synchronization the execution of actions.
    ''' WPF must use dispatchers, so in order for this engine to work in such an environment,
    ''' WPF dispatcher is used.
    ''' </remarks>
    Dim _Dispatcher As System.Windows.Threading.Dispatcher

    ''' <summary>
    ''' Defines a delegate that represents a custom condition whether to execute or not the DispatchedAction.
    ''' </summary>
    ''' <remarks>
    ''' This delegate gets its value in the constructor.
    ''' </remarks>
    Dim _ValidationCondition As Func(Of Boolean)
    ''' <summary>
    ''' Represents the Action that is executed by this class. When all requirements are met.
    ''' </summary>
    ''' <remarks></remarks>
    Dim _DispatchedAction As Action

    ''' <summary>
    ''' Represents the count of actions that were queued for execution but are not yet executed.
    ''' </summary>
    ''' <remarks>
    ''' Its value is altered within this class, it cannot be directly changed by the user.
    ''' </remarks>
    Dim _ActionsInQueue As Integer = 0

    ''' <summary>
    ''' Represents the Priority of the action in the dispatchers queue.
    ''' </summary>
    ''' <remarks>Priority is used when calling the Dispatcher.BeginInvoke method</remarks>
    Dim _Priority As System.Windows.Threading.DispatcherPriority = Windows.Threading.DispatcherPriority.Normal

    ''' <summary>
    ''' Represents the action which is passed to the dispatcher to synchronize the calls to the DispatchedAction
    ''' </summary>
    ''' <remarks>
    ''' This action is passed to the dispatchers Invoke method.
    ''' Basically, we decorate the user populated Action, so we can
    ''' set Pre and Post dispatching actions and control when the action is executed.
    ''' The value of this member is populated via the Initialize method.
    ''' </remarks>
    Dim _ExecutionAction As Action

    ''' <summary>
    ''' Represents an Action that optionally gets executed before the dispatched action is executed
    ''' </summary>
    ''' <remarks></remarks>
    Dim _PreExecutionAction As Action

    ''' <summary>
    ''' Represents an Action that optionally gets executed after the dispatched action is executed
    ''' </summary>
    ''' <remarks></remarks>
    Dim _PostExecutionAction As Action

    ''' <summary>
    ''' Represents a flag indicating whether to block the Execution of the base action
    ''' </summary>
    ''' <remarks>
    ''' The class which uses this functionality can control when the action is passed to the dispatcher.
    ''' Before this flag is set to false, the action can be executed but it is still not passed to the dispatcher.
    ''' Once the action is executed internally (from the dispatcher) if the flag has changed value then the action 
    ''' is not executed, otherwise it is.
    ''' </remarks>
    Dim _BlockExecution As Boolean = False


    ''' <summary>
    ''' Represents a flag which identifies whether the class will allow concurent executions 
    ''' of the same action object
    ''' </summary>
    ''' <remarks>
    ''' When this is true the class will not execute any action while there is another action in the queue, 
    ''' thus blocking other requests to be queued for execution.
    ''' The use of dispatchers guarantees to us that there is no concurrency (no concurent threads).
    ''' However, it is possible to get a stack overflow if there is a lot of synchronize calls to the dispatcher.
    ''' This may happen when the one calls type of class can generate a lot of such calls.
    ''' </remarks>
    Dim _BlockConcurentExecution As Boolean = False

#End Region

#Region "constructors"

    ''' <summary>
    ''' Hides the default parameterless constructor.
    ''' Forces the user of this class to use one of this class custom constructors.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()
        ' Every public constructor chains here, so the dispatcher and the execution delegate
        ' are always set before use.
        Initialize()
    End Sub

    ''' <summary>
    ''' Creates a new instance of this class.
    ''' </summary>
    ''' <param name="DispatchedAction">Represents the base action.</param>
    ''' <remarks></remarks>
    Public Sub New(DispatchedAction As Action)
        Me.New()
        _DispatchedAction = DispatchedAction
    End Sub

    ''' <summary>
    ''' Creates a new instance of this class.
    ''' </summary>
    ''' <param name="DispatchedAction">Represents the base action.</param>
    ''' <param name="ValidationCondition">Represents the condition that is used to validate that the base action is to be executed</param>
    ''' <remarks></remarks>
    Public Sub New(DispatchedAction As Action,
                   ValidationCondition As Func(Of Boolean))
        Me.New(DispatchedAction)
        _ValidationCondition = ValidationCondition
    End Sub

#End Region

    ''' <summary>
    ''' Populates the ExecutionAction class member.
    ''' </summary>
    ''' <remarks>To be called within the constructors of the class.</remarks>
    Public Sub Initialize()
        ' Captured once. Without a WPF Application this stays Nothing and Invoke and
        ' BeginInvoke throw.
        _Dispatcher = If(System.Windows.Application.Current Is Nothing, Nothing, System.Windows.Application.Current.Dispatcher)

        ' One stored delegate, so each queued run calls the same wrapper that applies the
        ' block and validation checks.
        _ExecutionAction = AddressOf ExecutionAction
    End Sub

    ''' <summary>
    ''' Provides read-write access to the _PreExecutionAction class member.
    ''' </summary>
    ''' <value>
    ''' When no action has been assigned, an empty action is assigned and returned.
    ''' </value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PreExecutionAction As Action
        Get
            ' Lazily replaced with a no-op so ExecutionAction can call it without a null
            ' check.
            If _PreExecutionAction Is Nothing Then
                _PreExecutionAction = Sub()
                                      End Sub
            End If
            Return _PreExecutionAction
        End Get
        Set(value As Action)
            _PreExecutionAction = value
        End Set
    End Property

    ''' <summary>
    ''' Provides read-write access to the _PostExecutionAction class member.
    ''' </summary>
    ''' <value>
    ''' When no action has been assigned, an empty action is assigned and returned.
    ''' </value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PostExecutionAction As Action
        Get
            If _PostExecutionAction Is Nothing Then
                _PostExecutionAction = Sub()
                                       End Sub
            End If
            Return _PostExecutionAction
        End Get
        Set(value As Action)
            _PostExecutionAction = value
        End Set
    End Property

    ''' <summary>
    ''' Provides read-write access to the _Priority class member.
    ''' </summary>
    ''' <value>Can be any element from the System.Windows.Threading.DispatcherPriority Enumeration</value>
    ''' <returns></returns>
    ''' <remarks>Represents the Priority of this action in the dispatchers queue.</remarks>
    Public Property Priority As System.Windows.Threading.DispatcherPriority
        Get
            Return _Priority
        End Get
        Set(value As System.Windows.Threading.DispatcherPriority)
            _Priority = value
        End Set
    End Property

    ''' <summary>
    ''' Provides read write access to the _BlockExecution class member.
    ''' </summary>
    ''' <value>
    ''' Represents a flag indicating that no execution is allowed.
    ''' This flag represents the ability to stop the dispatch action with another piece code.
    ''' </value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BlockExecution As Boolean
        Get
            ' Also reports blocked while BlockConcurentExecution is set and the run counter is
            ' above zero.
            Return _BlockExecution _
                OrElse (BlockConcurentExecution AndAlso _ActionsInQueue > 0)
        End Get
        Set(value As Boolean)
            _BlockExecution = value
        End Set
    End Property

    ''' <summary>
    ''' Provides read write access to the _BlockConcurentExecution class member.
    ''' </summary>
    ''' <value>Identifies whether concurency of ExecutionActions is allowed.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BlockConcurentExecution As Boolean
        Get
            Return _BlockConcurentExecution
        End Get
        Set(value As Boolean)
            _BlockConcurentExecution = value
        End Set
    End Property

    ''' <summary>
    ''' Evaluates whether the dispatched action should be executed.
    ''' </summary>
    ''' <returns>True if all requirements are met False otherwise.</returns>
    ''' <remarks>
    '''     Results of the evaluation depend on the validation condition given in the constructor.
    '''     When no condition is present this method always returns true.
    '''     This method is called via the ExecutionAction method.
    ''' </remarks>
    Private Function CanExecute() As Boolean
        ' With no condition from the constructor, the action always runs unless blocked.
        If _ValidationCondition Is Nothing Then
            Return True
        Else
            Return _ValidationCondition.Invoke()
        End If
    End Function


    ''' <summary>
    ''' Calls the _Dispatcher Invoke method with a predefined action.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Invoke()
        ' Synchronous. Called on the dispatcher thread it runs inline, so it can re-enter
        ' ExecutionAction.
        _Dispatcher.Invoke(_ExecutionAction)
    End Sub
    ''' <summary>
    ''' Calls the _Dispatcher BeginInvoke method with a predefined action.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BeginInvoke()
        ' Queued at the Priority current at call time. BlockExecution and the condition are
        ' evaluated when it runs, not when it is queued.
        _Dispatcher.BeginInvoke(_ExecutionAction, _Priority)
    End Sub

    ''' <summary>
    ''' Calls the _Dispatcher BeginInvoke method with a predefined action and given Priority.
    ''' </summary>
    ''' <param name="Priority"></param>
    ''' <remarks></remarks>
    Public Sub BeginInvoke(Priority As Windows.Threading.DispatcherPriority)
        _Dispatcher.BeginInvoke(_ExecutionAction, Priority)
    End Sub


    ''' <summary>
    ''' Calls the three built in actions in proper sequence and then calls the user specified action if given
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ExecutionAction()
        ' A blocked run still calls pre and post but skips the action and the counter.
        If BlockExecution Then
            PreExecutionAction.Invoke()
            PostExecutionAction.Invoke()
            Return
        End If
        ' Only runs that pass the block check are counted, and BlockExecution reads this
        ' count.
        _ActionsInQueue += 1
        Try
            PreExecutionAction.Invoke()
            If CanExecute() Then
                ' If pre or the action throws, post does not run.
                _DispatchedAction()
            End If
            PostExecutionAction.Invoke()
        Finally
            _ActionsInQueue -= 1
        End Try
    End Sub
End Class
