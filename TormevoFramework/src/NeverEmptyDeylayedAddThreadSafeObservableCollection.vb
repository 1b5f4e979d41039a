' Presents a source list as an IList with one optional trailing placeholder row for an item being
' added, and forwards change notifications toward the WPF dispatcher. The source is held only
' through a WeakReference; an enumerable that does not raise CollectionChanged is copied into a
' ThreadSafeObservableCollection(Of Object) that the wrapper keeps alive itself. BeginAdd creates
' or sets the placeholder and reports it as added at the last index, CancelAdd reports its
' removal, and CommitAdd moves it into the source, whose own Add event is then forwarded. With
' NeverEmpty set, EmptyListCleanup starts a fresh placeholder whenever the source is empty, and it
' runs from Count, removals, Clear and every source change. CollectionChanged is raised
' synchronously on the dispatcher thread, while PropertyChanged is queued to it.
Imports System.Collections.Specialized
Imports System.Threading
Imports System.Collections
Imports System.Reflection
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Threading
Imports System.Windows
Imports System.Linq

''' <summary>
''' Implements both IList and IEnumerator, so besides the independent snapshots from GetEnumerator
''' it keeps one shared cursor in m_CurrentIndex for MoveNext, Current and Reset.
''' </summary>
<Serializable()> _
Public Class NeverEmptyDeylayedAddThreadSafeObservableCollection
    Implements INotifyCollectionChanged, INotifyPropertyChanged
    Implements IList, IEnumerator

    'Below is stuff for the ThreadSafeObservableCollection
    Dim m_NeverEmpty As Boolean = True
    ''' <summary>
    ''' False means SourceType recomputes the element type on its next read.
    ''' </summary>
    Private m_SourceTypeSet As Boolean = False
    ''' <summary>
    ''' InitializeSource replaces this in the constructor before any other member runs.
    ''' </summary>
    Private m_Source As WeakReference = New WeakReference(New ThreadSafeObservableCollection(Of Object)())
    ''' <summary>
    ''' Keeps a source created by this wrapper alive, since nothing else holds it.
    ''' </summary>
    <NonSerialized()> _
    Private m_OwnedSource As Object
    ''' <summary>
    ''' The placeholder is held weakly, so once nothing else references it CommitPending turns False
    ''' and the extra row drops out of Count.
    ''' </summary>
    Private m_CurrentAddItem As New WeakReference(Nothing)
    Private m_IsCommiting As Boolean = False
    ''' <summary>
    ''' Cursor for the IEnumerator members; -1 means before the first row.
    ''' </summary>
    Private m_CurrentIndex As Integer = -1

    ''' <summary>
    ''' Nothing when no WPF Application is running; events are then raised directly on the calling
    ''' thread.
    ''' </summary>
    Private m_Dispatcher As Dispatcher
    Private m_SourceType As Type = GetType(Object)
    Private m_PreviousSourceCount As Integer = 0

    ''' <summary>
    ''' Initialize must run first because InitializeSource already raises notifications, and those
    ''' need m_Dispatcher to decide whether to marshal.
    ''' </summary>
    Public Sub New(ByVal collection As IEnumerable)
        'Step 1: Call the initialize method
        Initialize()
        'Step 2: Call initialize the underlying collection
        InitializeSource(collection)
    End Sub

    Private Sub Initialize()
        'Get the dipatcher
        m_Dispatcher = If(Application.Current Is Nothing, Nothing, Application.Current.Dispatcher)
    End Sub


    ''' <summary>
    ''' With 3 source items and a placeholder, Count is 4: index 3 returns the placeholder and 0 to
    ''' 2 read the source.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As Object Implements IList.Item
        Get
            If CurrentAddItem IsNot Nothing AndAlso index = Me.Count - 1 Then
                Return CurrentAddItem
            Else
                If index >= 0 AndAlso index < Count Then
                    Return Source(index)
                Else
                    Throw New IndexOutOfRangeException("Desired Index: " & index & vbLf & "Current Count: " & Count)
                End If
            End If
        End Get
        Set(ByVal value As Object)
            ' Assigning at index Count, or at the row of a pending placeholder, replaces the
            ' placeholder rather than writing into the source.
            If index = Me.Count OrElse (CommitPending AndAlso index = Me.Count - 1) Then
                ' Only the weak reference changes here; no CollectionChanged is raised for the new
                ' or replaced row.
                m_CurrentAddItem = New WeakReference(value)
            Else
                ' Index Count and the placeholder row were taken above, so this writes existing
                ' source positions only.
                If index >= 0 AndAlso index <= Count Then
                    Source(index) = value
                Else
                    Throw New IndexOutOfRangeException("Desired Index: " & index & vbLf & "Current Count: " & Count)
                End If
            End If
        End Set
    End Property
    Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Reading Count has a side effect: on an empty source with NeverEmpty and no placeholder it
    ''' calls BeginAdd, which creates a row and raises notifications.
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements IList.Count
        Get
            If Source.Count = 0 AndAlso CommitPending = False Then EmptyListCleanup()
            Return Source.Count + CInt(IIf(CommitPending, 1, 0))
        End Get
    End Property

    ''' <summary>
    ''' True only while the source is alive and no placeholder is pending.
    ''' </summary>
    Public ReadOnly Property IsSynchronized() As Boolean Implements IList.IsSynchronized
        Get
            Return m_Source.Target IsNot Nothing AndAlso CurrentAddItem Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Nothing once the weakly held source has been collected; a target that is not an IList throws
    ''' InvalidCastException on the cast.
    ''' </summary>
    Private Property Source() As IList
        Get
            Return DirectCast(m_Source.Target, IList)
        End Get
        Set(ByVal value As IList)
            ' Initialize collection. This is also called when the collection
            ' changes on the Dispatcher thread.
            InitializeSource(value)
            ' Reset the current item.
            If value Is Nothing Then
                m_SourceTypeSet = False
                m_SourceType = GetType(Object)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Computed lazily from the source's runtime type and cached until m_SourceTypeSet is cleared.
    ''' </summary>
    Public ReadOnly Property SourceType() As Type
        Get
            If Not m_SourceTypeSet Then
                SetSourceType()
            End If
            Return m_SourceType
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements IList.SyncRoot
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property CurrentAddItem() As Object
        Get
            Return m_CurrentAddItem.Target
        End Get
    End Property
    Private ReadOnly Property NotifyibleCollection() As INotifyCollectionChanged
        Get
            Return DirectCast(m_Source.Target, INotifyCollectionChanged)
        End Get
    End Property




    ''' <summary>
    ''' Before the first MoveNext the index is -1, which fails the range check in Item and throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Return Item(m_CurrentIndex)
        End Get
    End Property

#Region "Old Stuff"
    ''' <summary>
    ''' Excludes the placeholder, unlike Count.
    ''' </summary>
    Public ReadOnly Property SourceCount() As Integer
        Get
            Return Source.Count
        End Get
    End Property
    Public ReadOnly Property IsCommitting() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Tied to the weak reference, so a collected placeholder also reads as not pending.
    ''' </summary>
    Public ReadOnly Property CommitPending() As Boolean
        Get
            Return CurrentAddItem IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' Sets teh option if the list is never empty (the Observable collection will inset a blank record if empty
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NeverEmpty() As Boolean
        Get
            Return m_NeverEmpty
        End Get
        Set(ByVal value As Boolean)
            ' Changing the flag does not create a placeholder at once; that happens on the next
            ' Count read, removal or source change.
            m_NeverEmpty = value
            RaisePropertyChanged("NeverEmpty")
        End Set
    End Property

#End Region


    <NonSerialized()> _
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    <NonSerialized()> _
    Public Event CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Implements INotifyCollectionChanged.CollectionChanged

    ''' <summary>
    ''' Handler attached to the source's CollectionChanged in InitializeSource; every source change
    ''' ends up forwarded as this wrapper's own event.
    ''' </summary>
    Private Overloads Sub OnCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        RaisePropertyChanged("SourceCountChanged")

        'Check if our Source collection has raised the Notification.
        If (IsCommitting AndAlso e.Action = NotifyCollectionChangedAction.Add) Then 'stuff from the base observable collection
            'Correct multi select bug
            If e.NewItems.Count > 1 Then 'MULTI SELECT
                'Loop through the entire list.
                For Each AddedItem As Object In e.NewItems
                    If AddedItem IsNot Nothing AndAlso AddedItem.Equals(CurrentAddItem) = False Then
                        RaisePropertyChanged("IsCommiting")
                        Me.OnCollectionChanged(NotifyCollectionChangedAction.Add, AddedItem, Source.IndexOf(AddedItem))
                    End If
                Next
                m_IsCommiting = False
                m_CurrentAddItem = New WeakReference(Nothing)
                Exit Sub
            End If
        End If
        ' Running cleanup first means that when the source has just emptied, listeners receive the
        ' new placeholder's Add before the source's own event.
        EmptyListCleanup()
        Me.OnCollectionChanged(e)
    End Sub


#Region "RewriteStuff because there is a propogation bug (can be Replaced when using .net 4.0"
    Public Overloads Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
        ' Off the dispatcher thread the call is re-entered through Invoke at Send priority, so the
        ' caller blocks until listeners have run on the UI thread.
        If m_Dispatcher IsNot Nothing AndAlso Not IsOnDispatcherThread() Then
            m_Dispatcher.Invoke(DispatcherPriority.Send, New System.Threading.ThreadStart(Sub()
                                                                                              OnCollectionChanged(e)
                                                                                          End Sub))
        Else

            RaisePropertyChanged("Count")


            ' Listeners receive the event arguments unchanged, so indexes coming from the source
            ' are source indexes.
            RaiseEvent CollectionChanged(Me, e)

        End If
    End Sub
    ''' <summary>
    ''' With a dispatcher present the event is always queued with BeginInvoke at DataBind priority,
    ''' even on the dispatcher thread, so it arrives after CollectionChanged events raised in the
    ''' same call.
    ''' </summary>
    Public Overridable Overloads Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        If m_Dispatcher Is Nothing Then
            RaiseEvent PropertyChanged(Me, e)
            Return
        End If
        m_Dispatcher.BeginInvoke(New System.Threading.ThreadStart(Sub() RaiseEvent PropertyChanged(Me, e)), DispatcherPriority.DataBind)
    End Sub
#End Region


#Region "Interface Members"
    ''' <summary>
    ''' Copies the inner collection to the array
    ''' </summary>
    ''' <param name="array">The array.</param>
    ''' <param name="index">The index.</param>
    ''' <remarks></remarks>
    Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements IList.CopyTo
        ' The array must be castable to Object(); only source items are copied, never the
        ' placeholder.
        Source.CopyTo(DirectCast(array, Object()), index)
        ' Copying also drops any pending placeholder, raising its Remove notification.
        CancelAdd()
    End Sub

    ''' <summary>
    ''' Gets an enumerator to the inner collection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEnumerator() As IEnumerator Implements IList.GetEnumerator
        ' Each enumeration works on its own snapshot of the rows, placeholder included, so
        ' enumerations do not share a cursor.
        Reset()
        ' Rows are read through the indexer, so the placeholder appears last; the shared cursor is
        ' reset first as a side effect.
        Dim rows As New ArrayList()
        For i As Integer = 0 To Count - 1
            rows.Add(Me(i))
        Next
        Return rows.GetEnumerator()
    End Function


    ''' <summary>
    ''' Adds the specified value.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal value As Object) As Integer Implements IList.Add
        ' Goes straight to the source and returns the source's index; the placeholder stays as the
        ' last row, and the source's event is forwarded through the handler.
        Return Source.Add(value)
    End Function
#End Region

    Public Function BeginAdd() As Object
        ' With a collected source nothing is created and the current placeholder, possibly
        ' Nothing, is returned.
        If m_Source.Target IsNot Nothing Then
            ' Activator.CreateInstance needs a public parameterless constructor on SourceType;
            ' with the default Object type a plain Object becomes the placeholder.
            BeginAdd(Activator.CreateInstance(SourceType))
        End If

        Return CurrentAddItem
    End Function

    ''' <summary>
    ''' A pending placeholder is replaced without a Remove notification for it; passing Nothing
    ''' clears it silently.
    ''' </summary>
    Public Function BeginAdd(ByVal value As Object) As Object
        UpdateCurrentAddItem(value)
        If value IsNot Nothing Then
            ' Count already includes the new placeholder, so Count - 1 is its row: with 2 source
            ' items the Add is reported at index 2.
            OnCollectionChanged(NotifyCollectionChangedAction.Add, value, Count - 1)
        End If
        Return CurrentAddItem
    End Function

    ''' <summary>
    ''' If the value passed in is the same as the add poson then cancel the add
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CancelIfAddItemEquals(ByVal Value As Object) As Boolean
        ' Equality is decided by the placeholder's own Equals.
        If CommitPending AndAlso CurrentAddItem.Equals(Value) Then
            CancelAdd()
            Return True
        Else
            Return False
        End If
    End Function

    Public Overloads Sub CancelAdd()
        If CommitPending Then
            ' The Remove is raised while the placeholder still counts, so Count - 1 is its row
            ' index; clearing first would report the wrong index.
            OnCollectionChanged(NotifyCollectionChangedAction.Remove, CurrentAddItem, Count - 1)
            m_CurrentAddItem = New WeakReference(Nothing)
            RaisePropertyChanged("CurrentAddItem")
        End If
    End Sub

    ''' <summary>
    ''' If the value passed in is the same as the add poson then add (it then becomes a part of the collection)
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CommitIfAddItemEquals(ByVal Value As Object) As Boolean
        If CurrentAddItem IsNot Nothing AndAlso CurrentAddItem.Equals(Value) Then
            CommitAdd()
            Return True
        Else
            Return False
        End If
    End Function


    Public Overloads Sub CommitAdd()
        ' A strong local copy is needed because CancelAdd clears the weak reference before the
        ' item reaches the source.
        Dim pendingItem As Object = CurrentAddItem
        If pendingItem IsNot Nothing Then
            m_IsCommiting = True
            CancelAdd()
            ' Listeners see a Remove at the placeholder's index, then the source's Add for the
            ' same item forwarded by the handler.
            Source.Add(pendingItem)
            RaisePropertyChanged("CurrentAddItem")
        End If
    End Sub

    ''' <summary>
    ''' Raises only PropertyChanged for Count and CurrentAddItem; a CollectionChanged for the row is
    ''' left to the caller, as BeginAdd does.
    ''' </summary>
    Private Sub UpdateCurrentAddItem(ByVal value As Object)
        m_CurrentAddItem = New WeakReference(value)
        RaisePropertyChanged("Count")
        RaisePropertyChanged("CurrentAddItem")
    End Sub

    ''' <summary>
    ''' A pending placeholder survives Clear; otherwise, with NeverEmpty, cleanup starts a new one
    ''' on the now empty source.
    ''' </summary>
    Public Overloads Sub Clear() Implements IList.Clear
        m_IsCommiting = False
        Source.Clear()
        EmptyListCleanup()
    End Sub

    Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
        ' Equals is called on value, so a Nothing value throws NullReferenceException.
        Return value.Equals(CurrentAddItem) OrElse Source.Contains(value)
    End Function

    Public Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
        ' Any exception is swallowed, and the function then returns -1.
        Try
            ' With a placeholder pending, a Nothing value throws here and ends as -1 through the
            ' catch.
            If CommitPending AndAlso value.Equals(CurrentAddItem) Then Return Count - 1
            Return Source.IndexOf(value)
        Catch
        End Try
        Return -1

    End Function

    ''' <summary>
    ''' With 2 source items and no placeholder, Insert(2, x) makes x the placeholder without
    ''' notification; with a placeholder, Count is 3 and Insert(2, x) goes into the source ahead of
    ''' it.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
        ' An index below Count inserts into the source and shifts the rest. Index Count goes
        ' through the indexer and sets the placeholder.
        If index < Count Then
            Source.Insert(index, value)
        Else
            Me(index) = value
        End If
    End Sub

    Public Sub Remove(ByVal value As Object) Implements IList.Remove
        Source.Remove(value)
        ' The source is asked first, so an item matching the placeholder is also removed from the
        ' source if present there.
        If CommitPending AndAlso CurrentAddItem.Equals(value) Then UpdateCurrentAddItem(Nothing)
        EmptyListCleanup()
    End Sub

    Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
        ' With 2 source items and a placeholder, RemoveAt(2) clears the placeholder, and
        ' RemoveAt(0) or RemoveAt(1) removes from the source.
        If CommitPending AndAlso index = Count - 1 Then
            UpdateCurrentAddItem(Nothing)
        Else
            Source.RemoveAt(index)
        End If
        EmptyListCleanup()
    End Sub

    Private Sub InitializeSource(ByVal value As IEnumerable)
        ' Remove handler for oldValue.CollectionChanged
        If m_Source.Target IsNot Nothing Then
            ' A new delegate for the same method and target matches the one added earlier, so the
            ' old source stops feeding this wrapper.
            RemoveHandler Me.NotifyibleCollection.CollectionChanged, New NotifyCollectionChangedEventHandler(AddressOf Me.OnCollectionChanged)
        End If

        ' Add handler for newValue.CollectionChanged (if possible)
        If TypeOf value Is INotifyCollectionChanged Then
            ' Held weakly, so the caller must keep a notifying source alive, and it must also
            ' implement IList for Source to cast it.
            m_Source = New WeakReference(value)
        Else
            ' Non-notifying input is copied, so later changes to the original enumerable are not
            ' seen.
            m_OwnedSource = New ThreadSafeObservableCollection(Of Object)(value.OfType(Of Object)())
            m_Source = New WeakReference(m_OwnedSource)
        End If
        'Get the source Event type
        SetSourceType()


        ' Attached before the Reset is raised, so every later change of the new source is
        ' forwarded.
        AddHandler Me.NotifyibleCollection.CollectionChanged, New NotifyCollectionChangedEventHandler(AddressOf Me.OnCollectionChanged)

        m_PreviousSourceCount = Source.Count
        ' Announces every property found by reflection, since all of them may now read
        ' differently.
        RaisePropertyChanged()
        ' Raise the CollectionChanged event
        OnCollectionReset()
        ' Runs after the Reset so that, with NeverEmpty and an empty source, the placeholder's Add
        ' follows it.
        EmptyListCleanup()
    End Sub


    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        m_CurrentIndex += 1
        ' Count is read on every step, so the placeholder is visited last and rows added meanwhile
        ' are included.
        If m_CurrentIndex < Count Then
            RaisePropertyChanged("Current")
            Return True
        Else
            Return False
        End If

    End Function

    Public Overloads Sub Reset() Implements System.Collections.IEnumerator.Reset
        m_CurrentIndex = -1
        RaisePropertyChanged("Current")
    End Sub

    Public Sub EmptyListCleanup()
        ' Example: NeverEmpty, empty source and no placeholder calls BeginAdd, which creates a
        ' SourceType instance and reports an Add at index 0.
        If NeverEmpty AndAlso Source.Count = 0 AndAlso CommitPending = False Then BeginAdd()
    End Sub

    Protected Function IsOnDispatcherThread() As Boolean
        If m_Dispatcher Is Nothing Then
            Return False
        Else
            ' Compares managed thread IDs; without a dispatcher the answer is False, but
            ' OnCollectionChanged checks for Nothing first and raises directly.
            Return Thread.CurrentThread.ManagedThreadId = m_Dispatcher.Thread.ManagedThreadId
        End If
    End Function

    Protected Function IsDipatcherAvailable() As Boolean
        ' CheckAccess is True only on the dispatcher's own thread.
        Return m_Dispatcher IsNot Nothing AndAlso m_Dispatcher.CheckAccess()
    End Function

    Public Overloads Sub RaisePropertyChanged()
        ' Raises PropertyChanged once for each property that Reflection.FindProperties returns for
        ' the runtime type.
        For Each prop As PropertyInfo In Reflection.FindProperties(Me.GetType())
            OnPropertyChanged(New PropertyChangedEventArgs(prop.Name))
        Next
    End Sub

    Protected Overloads Sub RaisePropertyChanged(ByVal ParamArray PropertyNames As String())
        For Each PropertyName As String In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(PropertyName))
        Next

    End Sub


    Private Overloads Sub OnPropertyChanged(ByVal propertyName As String)
        OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
    End Sub

    Private Overloads Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, _
                                              ByVal item As Object, ByVal index As Integer)
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, item, index))
    End Sub

    Private Overloads Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, _
                                            ByVal item As Object, ByVal index As Integer, _
                                            ByVal oldIndex As Integer)
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, item, index, oldIndex))
    End Sub

    Private Overloads Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, _
                                              ByVal oldItem As Object, ByVal newItem As Object, ByVal index As Integer)
        ' The Replace constructor takes the new item before the old one, so the parameters are
        ' passed in swapped order.
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, newItem, oldItem, index))
    End Sub

    Private Overloads Sub OnCollectionReset()
        ' A Reset carries no items or indexes; listeners must re-read the whole list.
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

    ''' <summary>
    ''' Sets the type of the source.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetSourceType()
        Me.SetSourceType(Of IList)(Source)
    End Sub

    ''' <summary>
    ''' Sets the type of the source.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="SourceItems">The source items.</param>
    ''' <remarks></remarks>
    Private Sub SetSourceType(Of T)(ByVal SourceItems As T)
        ' Marked set before computing, so SourceType will not recompute even when the source is
        ' missing.
        m_SourceTypeSet = True
        If m_Source.Target Is Nothing Then
            m_SourceType = GetType(Object)
        Else
            Dim InnerListType As Type = m_Source.Target.GetType
            ' Only the runtime type's own generic arguments count: an ObservableCollection(Of T)
            ' yields T, while a non-generic subclass of it yields Object.
            If InnerListType.IsGenericType Then
                Dim typeArguments() As Type = InnerListType.GetGenericArguments()
                If typeArguments.Count = 0 Then
                    m_SourceType = GetType(Object)
                Else
                    m_SourceType = typeArguments(0)
                End If
            Else
                m_SourceType = GetType(Object)

            End If
        End If
    End Sub
End Class
