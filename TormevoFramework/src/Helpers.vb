' Wraps single values, keeps weakly referenced item lists and merges several containers into one
' bindable list. WrappedGeneric exposes one stored value both typed and as Object, and a write
' through either path raises change notifications under both names. AbstractWeakList stores
' WeakReferences and drops dead entries each time its contents are read.
' ConvertableCompositCollection presents the items of every container in CompositeSource as one
' flat list and sends each write to the first container that accepts it. It raises its
' notifications on the WPF application dispatcher that it captured at construction.
Imports System.Reflection
Imports System.Collections.Specialized
Imports System.ComponentModel

Public Class WrappedGeneric(Of T)
  Implements IWrappedGeneric(Of T), INotifyPropertyChangedRecursive
  Protected m_Item As T

  Public Property Item As T
    Get
      Return m_Item
    End Get
    Set(value As T)
      m_Item = value
      ' Both names are raised because NonGenericItem reads the same field, so bindings on either
      ' view must refresh.
      RaisePropertyChanged("Item", "NonGenericItem")
    End Set
  End Property

  ''' <summary>
  ''' Private, but it implements IWrappedObject.Item, so callers holding only the non-generic
  ''' interface reach it. The setter goes through Item so both notifications fire, and CType throws
  ''' if the value cannot convert to T.
  ''' </summary>
  Private Property NonGenericItem As Object Implements IWrappedObject.Item
    Get
      Return m_Item
    End Get
    Set(value As Object)
      Item = CType(value, T)
    End Set
  End Property

  Public Sub InitializeItem() Implements IWrappedGeneric(Of T).InitializeItem
    ' When T is a value type this test is false, so the value is never replaced.
    If Item Is Nothing Then
      Item = Activator.CreateInstance(Of T)()
    End If
  End Sub
  Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

  Public Sub RaisePropertyChanged() Implements INotifyPropertyChangedRecursive.RaisePropertyChanged
    ' Raises a change for each property the helper returns, then descends into property values
    ' that implement the same interface, so a whole object graph refreshes in one call. A Nothing
    ' value fails the TypeOf test and is skipped.
    For Each _Property As PropertyInfo In Reflection.FindProperties(Me.GetType())
      OnPropertyChanged(New PropertyChangedEventArgs(_Property.Name))
      If TypeOf _Property.GetValue(Me, Nothing) Is INotifyPropertyChangedRecursive Then
        If (CType(_Property.GetValue(Me, Nothing), INotifyPropertyChangedRecursive)) IsNot Nothing Then
          CType(_Property.GetValue(Me, Nothing), INotifyPropertyChangedRecursive).RaisePropertyChanged()
        End If
      End If
    Next
  End Sub

  Public Sub RaisePropertyChanged(ParamArray PropertyNames() As String) Implements INotifyPropertyChangedRecursive.RaisePropertyChanged
    ' Raises one event per name, in argument order. An empty array raises nothing.
    For Each _Property As String In PropertyNames
      OnPropertyChanged(New PropertyChangedEventArgs(_Property))
    Next
  End Sub

  Public Sub OnPropertyChanged(args As PropertyChangedEventArgs) Implements INotifyPropertyChangedRecursive.OnPropertyChanged
    RaiseEvent PropertyChanged(Me, args)
  End Sub

  Public Property CommentThreadID As Integer? Implements INotifyPropertyChangedRecursive.CommentThreadID

End Class

Public MustInherit Class AbstractWeakList(Of T)
  Implements IWeakList(Of T)
  Private m_InspectedCollection As New List(Of WeakReference)

  Public ReadOnly Property Count As Integer
    Get
      ' AsEnumerable is lazy, so ToList forces the pruning and the count. Every call walks the
      ' whole list.
      Return AsEnumerable.ToList.Count
    End Get
  End Property

  Public Function AsEnumerable() As IEnumerable(Of T) Implements IWeakList(Of T).AsEnumerable
    ' The list is replaced rather than edited in place. An item can still be collected between
    ' this IsAlive check and the later Target read.
    m_InspectedCollection = m_InspectedCollection.Where(Function(_Item) _Item.IsAlive).ToList

    ' Target is read during enumeration, and OfType drops any Nothing, including targets collected
    ' after pruning.
    Return m_InspectedCollection.Select(Function(_Item) _Item.Target).OfType(Of T)
  End Function

  Public Function Item(Index As Integer) As T Implements IWeakList(Of T).Item
    ' The index counts only live items, so the same index can name a different item after a
    ' collection. ElementAt throws past the end.
    Return AsEnumerable.ElementAt(Index)
  End Function

  Public Overridable Sub Add(item As T) Implements IWeakList(Of T).Add
    ' Duplicates are detected with default equality over live items. Because OfType never yields
    ' Nothing, adding Nothing stores a reference that is never alive, and it is pruned on the next
    ' read.
    If Not AsEnumerable.Contains(item) Then
      Me.m_InspectedCollection.Add(New WeakReference(item))
    End If
  End Sub

  Public Overridable Sub Remove(item As T) Implements IWeakList(Of T).Remove
    ' Removes every entry whose target equals item, not just the first one.
    m_InspectedCollection = m_InspectedCollection.Where(Function(_Item) Not Object.Equals(_Item.Target, item)).ToList
  End Sub

  Public Overridable Sub Clear() Implements IWeakList(Of T).Clear
    m_InspectedCollection.Clear()
  End Sub

  Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
    Return AsEnumerable.GetEnumerator
  End Function

  Public Function GetEnumeratorOfType() As IEnumerator
    Return AsEnumerable.GetEnumerator()
  End Function

  Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
    Return GetEnumeratorOfType()
  End Function
End Class

''' <summary>
''' Concrete subclass that adds nothing, so the abstract base can be instantiated.
''' </summary>
Public Class WeakList(Of T)
  Inherits AbstractWeakList(Of T)
End Class

Public Class ConvertableCompositCollection(Of T)
  Implements INotifyCollectionChanged, INotifyPropertyChanged, IEnumerable(Of T), IList(Of T)
  Protected m_Dispatcher As System.Windows.Threading.Dispatcher
  Private m_CompositeSource As ThreadSafeObservableCollection(Of ThreadSafeObservableCollectionContainer(Of T))
  Private m_PauseCollectionUpdates As Boolean = False
  Private m_Filter As Func(Of T, Boolean)
  Private m_PersistantValues As IList(Of T) = New List(Of T)


  Public Sub New()
    ' Without a WPF Application the dispatcher stays Nothing, and every event is raised on the
    ' calling thread.
    If System.Windows.Application.Current IsNot Nothing Then
      m_Dispatcher = System.Windows.Application.Current.Dispatcher
    Else
      m_Dispatcher = Nothing
    End If
    ' The field is assigned directly here, so OnCompositeSourceChanged is hooked only after the
    ' CompositeSource setter is used.
    m_CompositeSource = New ThreadSafeObservableCollection(Of ThreadSafeObservableCollectionContainer(Of T))
  End Sub

  Public Property PersistantValues As IList(Of T)
    Get
      Return m_PersistantValues
    End Get
    Set(value As IList(Of T))
      m_PersistantValues = value
      RaisePropertyChanged("PersistantValues")
      ' Each persistent value is added again through Add, which applies the filter and picks the
      ' first accepting container.
      UpdatePersistantValues()
    End Set
  End Property

  Public Property PauseCollectionUpdates As Boolean
    Get
      Return m_PauseCollectionUpdates
    End Get
    Set(value As Boolean)
      m_PauseCollectionUpdates = value
      ' Runs on both pausing and resuming, so persistent values are added again each time.
      UpdatePersistantValues()
      RaisePropertyChanged("PauseCollectionUpdates")
    End Set
  End Property

  Public Property CompositeSource As ThreadSafeObservableCollection(Of ThreadSafeObservableCollectionContainer(Of T))
    Get
      Return m_CompositeSource
    End Get
    Set(value As ThreadSafeObservableCollection(Of ThreadSafeObservableCollectionContainer(Of T)))
      ' The old source is unhooked before the new one is hooked, so it stops raising into this
      ' object. The value must not be Nothing, or AddHandler throws.
      If m_CompositeSource IsNot Nothing Then
        RemoveHandler m_CompositeSource.CollectionChanged, AddressOf OnCompositeSourceChanged
      End If
      m_CompositeSource = value
      AddHandler m_CompositeSource.CollectionChanged, AddressOf OnCompositeSourceChanged
      RaisePropertyChanged("CompositeSource", "Count")
    End Set
  End Property

  Public ReadOnly Property AsEnumerable As IEnumerable(Of T)
    Get
      ' Off the source's dispatcher thread, the items are flattened synchronously on that thread
      ' at Send priority and copied, so the caller gets a snapshot. On that thread the result is a
      ' lazy query that reads the containers again on each enumeration.
      If m_CompositeSource.dispatcher.CheckAccess = False Then
        Dim collection As IEnumerable(Of T) = New ThreadSafeObservableCollection(Of T)
        m_CompositeSource.dispatcher.Invoke(
          System.Windows.Threading.DispatcherPriority.Send,
          Sub()
            collection = m_CompositeSource.SelectMany(Function(Item) Item.SourceCollection).ToList
          End Sub)
        Return collection
      Else
        Return m_CompositeSource.SelectMany(Function(Item) Item.SourceCollection)
      End If
    End Get
  End Property

  Public ReadOnly Property Count As Integer Implements ICollection(Of T).Count
    Get
      Return AsEnumerable.Count
    End Get
  End Property

  Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly
    Get
      Return False
    End Get
  End Property

  Public Property Item(index As Integer) As T Implements IList(Of T).Item
    Get
      ' The index counts across containers in order. For example, with containers holding 2 and 3
      ' items, index 3 is the second item of the second container.
      Return AsEnumerable.ToList()(index)
    End Get
    Set(value As T)
      AsEnumerable.ToList()(index) = value
      RaisePropertyChanged("CompositeSource")
    End Set
  End Property

  Public Property Filter As Func(Of T, Boolean)
    Get
      Return m_Filter
    End Get
    Set(value As Func(Of T, Boolean))
      m_Filter = value
      RaisePropertyChanged("Filter")
    End Set
  End Property

  Public ReadOnly Property ApplyFilter As Boolean
    Get
      ' The filter is checked only in Add. Reads and items already stored are not filtered.
      Return m_Filter IsNot Nothing
    End Get
  End Property

  Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

  Public Sub RaisePropertyChanged()
    For Each _Property In Reflection.FindProperties(Me.GetType())
      RaisePropertyChanged(_Property.Name)
    Next
  End Sub

  Protected Sub RaisePropertyChanged(ParamArray PropertyNames() As String)
    For Each _Property As String In PropertyNames
      OnPropertyChanged(Me, New PropertyChangedEventArgs(_Property))
    Next
  End Sub

  Public Sub OnPropertyChanged(Sender As Object, e As PropertyChangedEventArgs)
    If m_Dispatcher IsNot Nothing AndAlso Not m_Dispatcher.CheckAccess Then
      ' PropertyChanged is posted asynchronously at DataBind priority, while OnCollectionChanged
      ' uses a blocking Invoke at Send priority, so the collection event is delivered before the
      ' caller continues.
      m_Dispatcher.BeginInvoke(
        Sub()
          RaiseEvent PropertyChanged(Me, e)
        End Sub,
        System.Windows.Threading.DispatcherPriority.DataBind)
    Else
      RaiseEvent PropertyChanged(Me, e)
    End If
  End Sub

  Public Event CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Implements INotifyCollectionChanged.CollectionChanged

  Public Sub OnCollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
    If m_Dispatcher IsNot Nothing AndAlso Not IsOnDispatcherThread() Then
      m_Dispatcher.Invoke(
        System.Windows.Threading.DispatcherPriority.Send,
        Sub()
          RaiseEvent CollectionChanged(Me, e)
        End Sub)
    Else
      RaiseEvent CollectionChanged(Me, e)
    End If
  End Sub

  Public Sub OnCompositeSourceChanged(Sender As Object, e As NotifyCollectionChangedEventArgs)
    ' While paused, changes to the source are dropped rather than queued.
    If PauseCollectionUpdates = False Then
      OnCollectionChanged(Me, e)
      UpdatePersistantValues()
      RaiseCollectionAndCountChanged()
    End If
  End Sub

  ''' <summary>
  ''' Container-level changes are forwarded even while updates are paused.
  ''' </summary>
  Public Sub OnContainerCollectionChanged(Sender As Object, e As NotifyCollectionChangedEventArgs)
    OnCollectionChanged(Me, e)
    RaiseCollectionAndCountChanged()
  End Sub

  Protected Sub RaiseCollectionAndCountChanged()
    RaisePropertyChanged("CollectionChanged", "Count")
  End Sub

  Public Sub UpdatePersistantValues()
    For Each PersistantValue In m_PersistantValues
      Add(PersistantValue)
    Next
  End Sub

  Public Sub AddContainer(Container As ThreadSafeObservableCollectionContainer(Of T))
    ' The container is added to the source before its handler is hooked, and its existing items
    ' are then announced as one Add event carrying a copy of the list.
    m_CompositeSource.Add(Container)
    AddHandler Container.CollectionChanged, AddressOf OnContainerCollectionChanged
    If Container.SourceCollection.Count > 0 Then
      OnContainerCollectionChanged(Container, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add,
                                                                                  Container.SourceCollection.ToList))
    End If
    RaiseCollectionAndCountChanged()
  End Sub

  Public Sub AddWithoutNotification(item As T)
    ' Goes through Add, which raises the CollectionChanged and Count property notifications when a
    ' container accepts the item. This method itself raises no CollectionChanged event.
    Add(item)
  End Sub

  'also available as AddWithoutNotification
  Private Sub Add1(item As T) Implements ICollection(Of T).Add
    ' The Boolean result is discarded, so an item that is filtered out or refused is dropped
    ' silently.
    Me.AddWithoutNotification(item)
  End Sub

  Public Sub CopyTo(array() As T, arrayIndex As Integer) Implements ICollection(Of T).CopyTo
    AsEnumerable.ToArray.CopyTo(array, arrayIndex)
  End Sub

  Public Overridable Sub RemoveContainer(Container As ThreadSafeObservableCollectionContainer(Of T))
    m_CompositeSource.Remove(Container)
    RemoveHandler Container.CollectionChanged, AddressOf OnContainerCollectionChanged
    ' The Remove event carries the container's items as they stood when it was removed.
    OnCollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, Container.SourceCollection.ToList))
    RaiseCollectionAndCountChanged()
  End Sub


  Public Function Add(item As T) As Boolean
    ' With containers A refusing and B accepting, the item goes to B and any later container is
    ' not tried. The result is False when the filter rejects the item or when no container accepts
    ' it, including when there are no containers.
    If ApplyFilter AndAlso Not Filter(item) Then Return False
    For Each Container In m_CompositeSource
      If Container.Add(item) Then
        RaiseCollectionAndCountChanged()
        Return True
      End If
    Next
    Return False
  End Function

  Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
    ' Any stops at the first container that reports a removal, so at most one container loses the
    ' item.
    If Not m_CompositeSource.Any(Function(Container) Container.Remove(item)) Then Return False

    RaiseCollectionAndCountChanged()
    Return True
  End Function

  Public Sub RemoveAt(index As Integer) Implements IList(Of T).RemoveAt
    ' The index is turned into a value and removed by value, so an equal item in an earlier
    ' container is removed instead.
    Remove(Item(index))
  End Sub

  Public Sub Clear() Implements ICollection(Of T).Clear
    ' Pausing and resuming each call UpdatePersistantValues, so persistent values are added again
    ' once the containers are emptied.
    PauseCollectionUpdates = True
    For Each Container In m_CompositeSource
      Container.Clear()
    Next
    PauseCollectionUpdates = False

    ' Listeners get one Reset after the clear, not one event per item.
    OnCollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    RaiseCollectionAndCountChanged()
  End Sub

  Public Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf
    Return AsEnumerable.ToList.IndexOf(item)
  End Function

  Public Sub Insert(index As Integer, item As T) Implements IList(Of T).Insert
    ' The index is ignored, and the item lands wherever Add places it.
    Add(item)
  End Sub

  Public Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
    Return AsEnumerable.Contains(item)
  End Function

  Public Function GetEnumeratorOf() As IEnumerator(Of T)
    Return AsEnumerable.GetEnumerator
  End Function

  Private Function GetEnumerator1() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
    Return GetEnumeratorOf()
  End Function

  Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return GetEnumeratorOf()
  End Function

  Protected Function IsOnDispatcherThread() As Boolean
    ' With no dispatcher this returns False, but OnCollectionChanged already checks for a missing
    ' dispatcher and raises directly.
    If m_Dispatcher Is Nothing Then Return False
    Return Threading.Thread.CurrentThread.ManagedThreadId = m_Dispatcher.Thread.ManagedThreadId
  End Function

  Protected Function IsDipatcherAvailable() As Boolean
    ' True only when a dispatcher exists and the current thread has access to it.
    Return m_Dispatcher IsNot Nothing AndAlso m_Dispatcher.CheckAccess
  End Function
End Class
