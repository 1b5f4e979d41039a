' Provides a Collection(Of T) whose changes raise collection and property notifications for WPF
' binding through the dispatcher captured at construction. It also provides a DependencyObject
' wrapper that forwards list calls and events to a replaceable inner collection. Each insert,
' remove, replace, move and clear updates storage first, then raises Item (and Count where the
' size changes), then one collection change. Property changes are queued on the dispatcher, while
' collection changes are sent synchronously from other threads. Without a dispatcher, or on the
' test-runner thread, events are raised directly. The wrapper re-raises the inner collection's
' events and can reject additions through AddFilter.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.Reflection
Imports System.Windows.Threading


''' <summary>
''' Stored items are serialized, but the dispatcher and the CollectionChanged subscribers are marked
''' NonSerialized, so thread affinity and handlers are not written out.
''' </summary>
<Serializable()> _
Public Class ThreadSafeObservableCollection(Of T)
    Inherits Collection(Of T)
    Implements INotifyCollectionChanged, INotifyPropertyChanged

    ''' <summary>
    ''' Set once in Initialized. It is Nothing when no WPF Application exists, and then every
    ''' notification fires synchronously on the caller's thread.
    ''' </summary>
    <NonSerialized()> _
    Public dispatcher As System.Windows.Threading.Dispatcher


    Public Sub New()
        Me.Initialized()
    End Sub

    ''' <summary>
    ''' For a non-null list, the base storage becomes a new List sized to the source count, and the
    ''' elements are then copied in, so later changes to the argument do not reach this collection.
    ''' </summary>
    Public Sub New(ByVal list As List(Of T))
        MyBase.new(If(list IsNot Nothing, New List(Of T)(list.Count), list))
        Me.CopyFrom(list)
        Me.Initialized()
    End Sub

    ''' <summary>
    ''' Copies the sequence into the default storage without raising notifications. Nothing is
    ''' rejected before any work is done.
    ''' </summary>
    Public Sub New(ByVal collection As IEnumerable(Of T))

        If collection Is Nothing Then
            Throw New ArgumentNullException("collection")
        End If

        Me.CopyFrom(collection)
        Me.Initialized()

    End Sub

    ''' <summary>
    ''' Adds straight to the Items list and bypasses InsertItem, so no events fire while the
    ''' collection is being built. A Nothing source is ignored.
    ''' </summary>
    Protected Sub CopyFrom(ByVal collection As IEnumerable(Of T))
        Dim items As IList(Of T) = Me.Items
        If collection IsNot Nothing AndAlso items IsNot Nothing Then
            Using enumerator As IEnumerator(Of T) = collection.GetEnumerator()
                While enumerator.MoveNext()
                    items.Add(enumerator.Current)
                End While
            End Using
        End If

    End Sub


    ''' <summary>
    ''' Resets the test flag and reads Application.Current again on each call. Derived types can
    ''' override this to change how the dispatcher is found.
    ''' </summary>
    Protected Overridable Sub Initialized()
        Me.m_IsUnitTesting = False
        dispatcher = Application.Current?.Dispatcher

        If dispatcher IsNot Nothing Then
            ' If the dispatcher thread is named TestRunnerThread, every event is raised
            ' synchronously, as if no dispatcher existed.
            If dispatcher.Thread.Name = "TestRunnerThread" Then
                Me.m_IsUnitTesting = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Classifies the caller three ways by managed thread id: no dispatcher, on the dispatcher
    ''' thread, or on another thread.
    ''' </summary>
    Protected ReadOnly Property DispatcherState As DispatcherStates
        Get
            If Me.dispatcher Is Nothing Then
                Return DispatcherStates.InAccessible
            End If

            If Me.IsOnDispatcherThread Then
                Return DispatcherStates.OnCurrentThread
            Else
                Return DispatcherStates.OnAnotherThread
            End If
        End Get
    End Property


    ''' <summary>
    ''' These names are passed to OnPropertyChanged after mutations so bound listeners re-read the
    ''' count and the indexer.
    ''' </summary>
    Protected Const CountString As String = "Count"
    Protected Const IndexerName As String = "Item"


#Region " Events "

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises one change event for each property that Reflection.FindProperties reports for the
    ''' runtime type. Each event goes through OnPropertyChanged's dispatch rule.
    ''' </summary>
    Public Sub RaisePropertyChanged()
        For Each PI As System.Reflection.PropertyInfo In Reflection.FindProperties(Me.GetType)
            Me.OnPropertyChanged(New PropertyChangedEventArgs(PI.Name))
        Next
    End Sub


    ''' <summary>
    ''' Raises one event per name, in order. An empty array raises nothing.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal ParamArray PropertyNames() As String)
        For Each PropertyName As String In PropertyNames
            Me.OnPropertyChanged(New PropertyChangedEventArgs(PropertyName))
        Next
    End Sub

    ''' <summary>
    ''' Raises directly when there is no dispatcher or under the test runner. Otherwise it queues
    ''' the raise with BeginInvoke, even on the dispatcher thread, so handlers run after the current
    ''' call returns.
    ''' </summary>
    Public Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        If dispatcher Is Nothing OrElse Me.m_IsUnitTesting Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            dispatcher.BeginInvoke(Sub() RaiseEvent PropertyChanged(Me, e), DispatcherPriority.DataBind)
        End If
    End Sub

    <NonSerialized()> _
    Public Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged

    ''' <summary>
    ''' Holds the reentrancy monitor while handlers run. From another thread it blocks with a
    ''' synchronous Invoke at Send priority, so handlers see the change before the mutating call
    ''' returns. On the dispatcher thread, or without a dispatcher, it raises inline.
    ''' </summary>
    Public Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
        Using Me.BlockReentrancy()
            If Me.m_IsUnitTesting = False AndAlso dispatcher IsNot Nothing AndAlso Not Me.IsOnDispatcherThread() Then
                dispatcher.Invoke(DispatcherPriority.Send, New Action(Sub() RaiseEvent CollectionChanged(Me, e)))
            Else
                RaiseEvent CollectionChanged(Me, e)
            End If
        End Using
    End Sub

#End Region

#Region " Non Collection Specific Methods "

    ''' <summary>
    ''' Shadows only hides the base member. The base Add still reaches the overridden InsertItem
    ''' with index equal to Count, so notifications fire either way.
    ''' </summary>
    Public Shadows Sub Add(ByVal item As T)
        MyBase.Add(item)
    End Sub

    ''' <summary>
    ''' The base Remove finds the first equal item and calls the overridden RemoveItem. An absent
    ''' item changes nothing and raises nothing.
    ''' </summary>
    Public Shadows Sub Remove(ByVal Item As T)
        Dim index As Integer = Me.Items.ToList.IndexOf(Item)
        MyBase.Remove(Item)
    End Sub

    Public Shadows Sub Move(ByVal oldIndex As Integer, ByVal newIndex As Integer)
        Me.MoveItem(oldIndex, newIndex)
    End Sub

#End Region

#Region " Collection Specific Methods "

    ''' <summary>
    ''' Clears storage, then raises Count, Item and a single Reset, because Reset carries no removed
    ''' items.
    ''' </summary>
    Protected Overrides Sub ClearItems()
        CheckReentrancy()
        MyBase.ClearItems()
        OnPropertyChanged(CountString)
        OnPropertyChanged(IndexerName)
        OnCollectionReset()
    End Sub

    ''' <summary>
    ''' The item is read before removal so the Remove event can report it with its former index.
    ''' </summary>
    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        CheckReentrancy()
        Dim removedItem As T = Me.Item(index)
        MyBase.RemoveItem(index)
        OnPropertyChanged(CountString)
        OnPropertyChanged(IndexerName)
        OnCollectionChanged(NotifyCollectionChangedAction.Remove, removedItem, index)
    End Sub

    ''' <summary>
    ''' Appending to a three-item collection arrives here with index 3, and the Add event reports
    ''' that index.
    ''' </summary>
    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
        CheckReentrancy()
        MyBase.InsertItem(index, item)
        OnPropertyChanged(CountString)
        OnPropertyChanged(IndexerName)
        OnCollectionChanged(NotifyCollectionChangedAction.Add, item, index)
    End Sub

    ''' <summary>
    ''' A replace leaves Count unchanged, so only Item is raised, followed by Replace with the old
    ''' and new item at the same index.
    ''' </summary>
    Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As T)
        CheckReentrancy()
        Dim originalItem As T = Me.Item(index)
        MyBase.SetItem(index, item)
        OnPropertyChanged(IndexerName)
        OnCollectionChanged(NotifyCollectionChangedAction.Replace, originalItem, item, index)
    End Sub

    ''' <summary>
    ''' Removes and then inserts through the base hooks, which skips the overridden Remove and
    ''' Insert notifications and raises one Move instead. newIndex applies after the removal: moving
    ''' index 0 to 2 in [a,b,c] gives [b,c] and then [b,c,a].
    ''' </summary>
    Protected Overridable Sub MoveItem(ByVal oldIndex As Integer, ByVal newIndex As Integer)
        CheckReentrancy()
        Dim removedItem As T = Me.Item(oldIndex)
        MyBase.RemoveItem(oldIndex)
        MyBase.InsertItem(newIndex, removedItem)
        OnPropertyChanged(IndexerName)
        OnCollectionChanged(NotifyCollectionChangedAction.Move, removedItem, newIndex, oldIndex)
    End Sub

    ''' <summary>
    ''' Empties storage through Items, so no property or collection change is raised and bound views
    ''' are not told.
    ''' </summary>
    Protected Overridable Sub ClearWithoutNotification()
        Me.Items.Clear()
    End Sub

#End Region

#Region " Related to Derived Classes "

    ''' <summary>
    ''' Counts nested BlockReentrancy scopes for this instance.
    ''' </summary>
    Private _monitor As New SimpleMonitor()

    ''' <summary>
    ''' Forwards a change from another source. From another thread it queues OnPropertyChanged on
    ''' the dispatcher, which then applies its own dispatch rule. Otherwise it raises directly with
    ''' the original sender.
    ''' </summary>
    Protected Sub OnDerivedPropertyChanged(Sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If Me.m_IsUnitTesting = False AndAlso dispatcher IsNot Nothing AndAlso dispatcher.CheckAccess = False Then
            dispatcher.BeginInvoke(DispatcherPriority.DataBind, Sub() Me.OnPropertyChanged(e))
        Else
            RaiseEvent PropertyChanged(Sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Forwards a collection change with the original sender, blocking on the dispatcher when
    ''' called from another thread.
    ''' </summary>
    Protected Sub OnDerivedCollectionChanged(Sender As Object, e As NotifyCollectionChangedEventArgs)
        If Me.m_IsUnitTesting = False AndAlso dispatcher IsNot Nothing AndAlso dispatcher.CheckAccess = False Then
            dispatcher.Invoke(DispatcherPriority.DataBind, New Action(Sub() RaiseEvent CollectionChanged(Sender, e)))
        Else
            RaiseEvent CollectionChanged(Sender, e)
        End If
    End Sub

#End Region

#Region " SimpleMonitor "

    ''' <summary>
    ''' Increments the busy count and returns the monitor itself. Disposing the monitor decrements
    ''' the count, so a Using block marks the span in which handlers run.
    ''' </summary>
    Protected Function BlockReentrancy() As System.IDisposable
        _monitor.Enter()
        Return _monitor
    End Function

    Protected Sub CheckReentrancy()
        If _monitor.Busy() Then
        End If
    End Sub

    ''' <summary>
    ''' Compares managed thread ids instead of calling CheckAccess. Returns False when no dispatcher
    ''' was captured.
    ''' </summary>
    Protected Function IsOnDispatcherThread() As Boolean
        If dispatcher Is Nothing Then
            Return False
        End If

        Return System.Threading.Thread.CurrentThread.ManagedThreadId = dispatcher.Thread.ManagedThreadId
    End Function

    ''' <summary>
    ''' True only when a dispatcher exists and CheckAccess confirms the calling thread is its
    ''' thread.
    ''' </summary>
    Protected Function IsDipatcherAvailable() As Boolean
        If dispatcher Is Nothing Then
            Return False
        End If

        If dispatcher.CheckAccess Then
            Return True
        Else
            Return False
        End If
    End Function


    ' This class helps prevent reentrant calls.
    <Serializable(), System.Runtime.CompilerServices.TypeForwardedFrom("WindowsBase, Version=3.0.0.0, Culture=Neutral, PublicKeyToken=31bf3856ad364e35")> _
    Private Class SimpleMonitor
        Implements IDisposable
        ''' <summary>
        ''' A plain counter that tracks nesting depth. Every Enter must be paired with a Dispose, or
        ''' Busy stays true.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub Enter()
            _busyCount += 1
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _busyCount -= 1
        End Sub

        Public ReadOnly Property Busy() As Boolean
            Get
                ' Busy while at least one Enter has no matching Dispose.
                Return _busyCount > 0
            End Get
        End Property

        Private _busyCount As Integer
    End Class

    ''' <summary>
    ''' Set in Initialized. When it is true, every event is raised synchronously on the caller's
    ''' thread.
    ''' </summary>
    Private m_IsUnitTesting As Boolean = False

#End Region

#Region " BackGround Notifications "

    Private Sub OnPropertyChanged(ByVal propertyName As String)
        Me.OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
    End Sub

    Private Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, ByVal item As Object, ByVal index As Integer)
        Me.OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, item, index))

    End Sub

    ''' <summary>
    ''' Used for moves: it passes both the new index and the old index to the event args.
    ''' </summary>
    Private Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, ByVal item As Object, ByVal index As Integer, ByVal oldIndex As Integer)
        Me.OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, item, index, oldIndex))
    End Sub

    ''' <summary>
    ''' Arguments are reordered to newItem, oldItem, the order the Replace constructor of
    ''' NotifyCollectionChangedEventArgs takes.
    ''' </summary>
    Private Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, ByVal oldItem As Object, ByVal newItem As Object, ByVal index As Integer)
        Me.OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, newItem, oldItem, index))
    End Sub

    ''' <summary>
    ''' Reset args carry no items, which matches the clear that comes before them.
    ''' </summary>
    Private Sub OnCollectionReset()
        Me.OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

#End Region

End Class

''' <summary>
''' Presents the collection held in SourceCollection as an IList(Of T), delegating every list member
''' to it and re-raising its CollectionChanged events.
''' </summary>
Public Class ThreadSafeObservableCollectionContainer(Of T)
    Inherits DependencyObject
    Implements INotifyCollectionChanged, IList(Of T)

    ''' <summary>
    ''' Set at construction. It is Nothing outside a WPF application, and then events are raised on
    ''' the calling thread.
    ''' </summary>
    Protected m_dispatcher As System.Windows.Threading.Dispatcher

    ''' <summary>
    ''' Every change to this property, including the first assignment in the constructor, runs
    ''' OnSourceCollectionChanged to move the handler.
    ''' </summary>
    Public Shared ReadOnly SourceCollectionProperty As DependencyProperty =
        DependencyProperty.Register("SourceCollection",
            GetType(ThreadSafeObservableCollection(Of T)),
            GetType(ThreadSafeObservableCollectionContainer(Of T)),
            New PropertyMetadata(Nothing, AddressOf ThreadSafeObservableCollectionContainer(Of T).OnSourceCollectionChanged))

    ''' <summary>
    ''' An optional predicate that only Add consults. Insert and the indexer bypass it.
    ''' </summary>
    Public Shared ReadOnly AddFilterProperty As DependencyProperty =
        DependencyProperty.Register("AddFilter",
            GetType(Func(Of T, Boolean)),
            GetType(ThreadSafeObservableCollectionContainer(Of T)),
            New PropertyMetadata(Nothing))

    Public Sub New()
        m_dispatcher = If(Application.Current IsNot Nothing, Application.Current.Dispatcher, Nothing)
        ' Assigning a new collection triggers the property callback, so the wrapper is subscribed
        ' from the start.
        SourceCollection = New ThreadSafeObservableCollection(Of T)()
    End Sub

    Public Property SourceCollection As ThreadSafeObservableCollection(Of T)
        Get
            Return CType(GetValue(ThreadSafeObservableCollectionContainer(Of T).SourceCollectionProperty), ThreadSafeObservableCollection(Of T))
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of T))
            SetValue(ThreadSafeObservableCollectionContainer(Of T).SourceCollectionProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' PropertyMetadata needs a Shared callback. This one forwards to the instance overload and
    ''' ignores objects of other types.
    ''' </summary>
    Public Shared Sub OnSourceCollectionChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim container As ThreadSafeObservableCollectionContainer(Of T) = TryCast(d, ThreadSafeObservableCollectionContainer(Of T))
        If container Is Nothing Then
            Return
        End If
        container.OnSourceCollectionChanged(e)
    End Sub

    Public Property AddFilter As Func(Of T, Boolean)
        Get
            Return CType(GetValue(ThreadSafeObservableCollectionContainer(Of T).AddFilterProperty), Func(Of T, Boolean))
        End Get
        Set(ByVal value As Func(Of T, Boolean))
            SetValue(ThreadSafeObservableCollectionContainer(Of T).AddFilterProperty, value)
        End Set
    End Property

    Public Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged

    ''' <summary>
    ''' From another thread the raise is queued asynchronously with Me as sender. On the dispatcher
    ''' thread, or without a dispatcher, the given sender is passed through unchanged.
    ''' </summary>
    Public Sub OnCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        If m_dispatcher IsNot Nothing AndAlso Not m_dispatcher.CheckAccess() Then
            m_dispatcher.BeginInvoke(Sub() RaiseEvent CollectionChanged(Me, e), DispatcherPriority.DataBind)
        Else
            RaiseEvent CollectionChanged(sender, e)
        End If
    End Sub

    Protected Sub OnSourceCollectionCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        OnCollectionChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Detaches from the old collection so a replaced collection no longer drives this wrapper's
    ''' events. A Nothing value leaves the wrapper unsubscribed.
    ''' </summary>
    Public Sub OnSourceCollectionChanged(ByVal e As DependencyPropertyChangedEventArgs)
        Dim oldCollection As ThreadSafeObservableCollection(Of T) = TryCast(e.OldValue, ThreadSafeObservableCollection(Of T))
        If oldCollection IsNot Nothing Then
            RemoveHandler oldCollection.CollectionChanged, AddressOf OnSourceCollectionCollectionChanged
        End If
        If e.NewValue Is Nothing Then
        Else
            ' SourceCollection already returns the new value here, because the callback runs after
            ' the value is stored.
            AddHandler SourceCollection.CollectionChanged, AddressOf OnSourceCollectionCollectionChanged
        End If
    End Sub

    ''' <summary>
    ''' Returns False when AddFilter rejects the item, and then nothing is added or raised. With no
    ''' filter, every item is added.
    ''' </summary>
    Public Function Add(ByVal value As T) As Boolean
        If AddFilter Is Nothing Then
            SourceCollection.Add(value)
            Return True
        Else
            If AddFilter.Invoke(value) Then
                SourceCollection.Add(value)
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' ICollection.Add has no return value, so the filter's result is discarded.
    ''' </summary>
    Public Sub AddWithoutReturn(ByVal item As T) Implements ICollection(Of T).Add
        Add(item)
    End Sub

    Public Sub Clear() Implements ICollection(Of T).Clear
        SourceCollection.Clear()
    End Sub

    Public Function Contains(ByVal item As T) As Boolean Implements ICollection(Of T).Contains
        Return SourceCollection.Contains(item)
    End Function

    Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements ICollection(Of T).CopyTo
        SourceCollection.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count As Integer Implements ICollection(Of T).Count
        Get
            Return SourceCollection.Count
        End Get
    End Property

    ''' <summary>
    ''' Always reports writable, and mutations go straight to the inner collection.
    ''' </summary>
    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function Remove(ByVal item As T) As Boolean Implements ICollection(Of T).Remove
        ' Cast to ICollection to reach the Boolean Remove, because the collection's own Shadows
        ' Remove is a Sub.
        Return CType(SourceCollection, ICollection(Of T)).Remove(item)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return SourceCollection.GetEnumerator()
    End Function

    Public Function IndexOf(ByVal item As T) As Integer Implements IList(Of T).IndexOf
        Return SourceCollection.IndexOf(item)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal item As T) Implements IList(Of T).Insert
        SourceCollection.Insert(index, item)
    End Sub

    Public Property Item(ByVal index As Integer) As T Implements IList(Of T).Item
        Get
            Return SourceCollection(index)
        End Get
        Set(ByVal value As T)
            SourceCollection(index) = value
        End Set
    End Property

    Public Sub RemoveAt(ByVal index As Integer) Implements IList(Of T).RemoveAt
        SourceCollection.RemoveAt(index)
    End Sub

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return SourceCollection.GetEnumerator()
    End Function

End Class
