''' <summary>
''' NavigationDebugSingleton keeps weak references to the views and view models
''' that are created, so that they can be dumped for debugging.
''' </summary>
Public NotInheritable Class NavigationDebugSingleton

#Region " Instance Creation "

    ''' <summary>
    ''' Property that returns the instance to this singleton object.
    ''' </summary>
    ''' <remarks>
    ''' This is a classic Singleton pattern. Instead of allowing a standard public
    '''  constructor, the constructor is private and accessed through this property.
    ''' This Instance Property simply confirms there is not already an instance of
    ''' the singleton. If not, then it creates one.
    ''' </remarks>
    Public Shared ReadOnly Property Instance() As NavigationDebugSingleton
        Get
            ' The flag is set under the mutex once the instance is assigned, so only the first
            ' read of Instance builds the object; every later read skips straight to returning m_Instance.
            If Not m_IsInstanceInitialized Then
                ' The mutex is held only around construction, and this thread releases it once
                ' the instance is assigned.
                m_Mutex.WaitOne()
                If Not m_IsInstanceInitialized Then
                    'create a new instance of the singleton
                    m_Instance = New NavigationDebugSingleton()
                    m_IsInstanceInitialized = True
                End If
                m_Mutex.ReleaseMutex()
            End If
            '  then when the instance has been created, always return that one
            Return m_Instance
        End Get
    End Property

    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    Private Sub New()
        ' This captures the dispatcher of the thread that first reads Instance.
        ' CurrentDispatcher creates one for that thread if it has none, so the first read
        ' should come from the UI thread.
        m_Dispatcher = Windows.Threading.Dispatcher.CurrentDispatcher

    End Sub

#End Region ' Instance Creation

    ''' <summary>
    ''' There can be only one instance of the NavigationDebugSingleton.
    ''' </summary>
    ''' <remarks>
    ''' The m_Instance field is the main reference to this singleton object.
    ''' </remarks>
    Private Shared m_Instance As NavigationDebugSingleton

    ''' <summary>
    ''' This is set to true after the one-and-only instance is created.
    ''' </summary>
    Private Shared m_IsInstanceInitialized As Boolean = False

    ''' <summary>
    ''' This Mutex allows for thread-locking protection<br />.
    ''' Mutex objects are similar to critical section objects, 
    ''' but Mutex objects can be used by threads in different processes to synchronize access to a shared resource
    ''' </summary>
    Private Shared m_Mutex As New System.Threading.Mutex

    Private m_Dispatcher As System.Windows.Threading.Dispatcher

    ''' <summary>
    ''' This list holds the view models registered for the debug dump.
    ''' </summary>
    Private m_ViewModels As New Tormevo.Framework.WeakList(Of ViewModelBase)

    ''' <summary>
    ''' This is exposed through the IWeakList interface, while Views below exposes the concrete
    ''' WeakList type.
    ''' </summary>
    Public ReadOnly Property ViewModels As Framework.IWeakList(Of ViewModelBase)
        Get
            Return m_ViewModels
        End Get
    End Property

    Private m_Views As New Tormevo.Framework.WeakList(Of Tormevo.Framework.IView)

    Public ReadOnly Property Views As Framework.WeakList(Of Tormevo.Framework.IView)
        Get
            Return m_Views
        End Get
    End Property

    ''' <summary>
    ''' This is the dispatcher captured at construction. Use it to marshal work onto that
    ''' thread.
    ''' </summary>
    Public ReadOnly Property SharedDispatcher As System.Windows.Threading.Dispatcher
        Get
            Return m_Dispatcher
        End Get
    End Property

    Public ReadOnly Property DumpToOutputWindowCommand() As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built on every read, so each binding gets its own
            ' instance.
            Return New RelayCommand(AddressOf DumpToOutputWindow)
        End Get
    End Property

    ''' <summary>
    ''' The value argument is ignored. It exists only to match the Action(Of Object) that
    ''' RelayCommand takes.
    ''' </summary>
    Public Sub DumpToOutputWindow(ByVal value As Object)

        ' The blank line separates this dump from earlier trace output.
        Framework.TraceDebug.Write("")

        Framework.TraceDebug.Write("Views:")

        For Each View As Framework.IView In Me.Views
            Framework.TraceDebug.Write("View       IsCachable = " + View.IsCachable.ToString())
            Framework.TraceDebug.Write("                 Type = " + View.GetType().ToString())
        Next

        Framework.TraceDebug.Write("")

        Framework.TraceDebug.Write("ViewModels:")

        For Each VM As ViewModelBase In Me.ViewModels
            Framework.TraceDebug.Write("ViewModel   PageTitle = " + VM.PageTitle)
            Framework.TraceDebug.Write("          PageIsDirty = " + VM.PageIsDirty.ToString)
            Framework.TraceDebug.Write("        IsPageLoading = " + VM.IsPageLoading.ToString)
            Framework.TraceDebug.Write("    AppPermissionCode = " + VM.AppPermissionCode.ToString)
            Framework.TraceDebug.Write("                 Type = " + VM.GetType().ToString())
        Next

    End Sub

End Class
