' Keeps a list of editable wrappers (W) in step with a source list of plain items (T), and exposes
' the wrappers as a WPF editable collection view. InitializeSource wraps every source item into a
' new observable Items list, binds that list to a CollectionViewSource and subscribes to both
' lists. OnSourceCollectionChanged copies source changes into Items, and OnCollectionChanged
' copies Items changes back into Source; the SourceChanging and ItemsChanging blocks of the
' reentrancy manager stop each copy from echoing back. Adding goes through BeginAdd and then
' CommitAdd or CancelAdd, with CommitEdit and CancelEdit covering open edits. With NeverEmpty set,
' EmptyListCleanup puts a blank wrapper into any list that becomes empty.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Data

#Region "Transactable Wrapped Observable Collection"


''' <summary>
''' W must expose a T through its Item property, and wrappers are built with
''' Activator.CreateInstance, so W needs a public parameterless constructor.
''' </summary>
<Serializable()> _
Public Class TransactableWrappedGenericCollection(Of T, W As {IWrappedEditableGeneric(Of T)})
    Implements IList(Of W), INotifyCollectionChanged, INotifyPropertyChanged, ITransactableWrappedObservableCollection, IEditableCollectionView, ICollectionView


#Region "Privates"
    ''' <summary>
    ''' When True, a list that drops to zero wrappers gets a blank wrapper through BeginAdd, so
    ''' there is always a row to edit.
    ''' </summary>
    Private m_NeverEmpty As Boolean = True

    ''' <summary>
    ''' Last wrapper handed to BeginAdd, and the one CancelAdd removes; the CurrentAddItem property
    ''' instead searches Items for the first uninitialized wrapper.
    ''' </summary>
    Private m_CurrentAddItem As W
    ''' <summary>
    ''' Named blocks keyed by MonitorType: as used here, Item reads whether a block is open,
    ''' CheckReentrancy opens one and its False result is treated as the block already being open,
    ''' and ExitBlock closes it.
    ''' </summary>
    Private m_ReentrancyManager As New ReentrancyManager(Of MonitorType)

    ' dispatcher associated with Target object.
    Private m_Dispatcher As System.Windows.Threading.Dispatcher
#End Region ' Privates


#Region "Constructor"
    ''' <summary>
    ''' Initialize must run first so the dispatcher is known before InitializeSource raises its
    ''' first notifications.
    ''' </summary>
    Public Sub New(ByVal collection As IEnumerable(Of T))
        Initialize()
        InitializeSource(collection)
    End Sub


    Private Sub Initialize()
        ' Outside a running WPF Application this stays Nothing, and every notification is then
        ' raised on the calling thread.
        m_Dispatcher = If(System.Windows.Application.Current Is Nothing, Nothing, System.Windows.Application.Current.Dispatcher)
    End Sub
#End Region

#Region "Properties"

    Private m_SourceType As Type = GetType(Object)
    ''' <summary>
    ''' The source is held only weakly, so a notifying source must be kept alive by the caller; once
    ''' it is collected, Source and NotifyibleCollection read Nothing.
    ''' </summary>
    Private m_Source As New WeakReference(Nothing)
    ''' <summary>
    ''' Keeps the copy made of a source that raises no change events alive, since nothing else holds it.
    ''' </summary>
    Private m_OwnedSource As IList(Of T)
    ''' <summary>
    ''' Wrappers shown to the view; InitializeSource replaces this list with a new one, so
    ''' references taken from Items or DisplayItems before a reset go stale.
    ''' </summary>
    Private m_Items As IList(Of W) = New ThreadSafeObservableCollection(Of W)()
    Private m_NewItemPlaceholderPosition As NewItemPlaceholderPosition = NewItemPlaceholderPosition.AtEnd
    ''' <summary>
    ''' Its View is rebuilt whenever InitializeSource binds a new Items list; the ICollectionView
    ''' members below forward to whichever view is current.
    ''' </summary>
    Private m_CollectionViewSource As New CollectionViewSource

    ''' <summary>
    ''' Indexes wrappers in Items order, which can include the blank placeholder, not positions in
    ''' the source list.
    ''' </summary>
    Public Default Property Item(ByVal index As Integer) As W Implements IList(Of W).Item
        Get
            Return Items.Item(index)
        End Get
        Set(value As W)
            Items.Item(index) = value
        End Set
    End Property

#Region "IEnumerableCollection"
    Protected ReadOnly Property Items() As IList(Of W)
        Get
            Return m_Items
        End Get
    End Property

    Public ReadOnly Property View() As ICollectionView
        Get
            Return m_CollectionViewSource.View
        End Get
    End Property
    ''' <summary>
    ''' Converts into ObservableCollection as internal Source
    ''' Synchronizes Source and Target Actions
    ''' </summary>
    Protected Property Source As IList(Of T)
        Get
            Return m_Source.Target
        End Get
        Set(ByVal value As IList(Of T))
            ' Setting Source rewraps every item and raises a reset, so existing wrappers and their
            ' state are replaced.
            InitializeSource(value)
        End Set
    End Property

    Public ReadOnly Property SourceCollection As IEnumerable Implements ICollectionView.SourceCollection
        Get
            ' Hands out the T list, not the wrappers that the view enumerates.
            Return Source
        End Get
    End Property
    ''' <summary>
    ''' Internal Changes propogated to SourceCollection
    ''' </summary>
    Public ReadOnly Property DisplayItems As IEnumerable Implements ITransactableWrappedObservableCollection.DisplayItems
        Get
            Return m_Items
        End Get
    End Property
    ''' <summary>
    ''' Only Sourcne is Notifyble, Not Items
    ''' </summary>
    Private ReadOnly Property NotifyibleCollection As INotifyCollectionChanged
        Get
            Return m_Source.Target
        End Get
    End Property

    ''' <summary>
    ''' Returns the Number of Items in the Target (All Wrapped and Unwrapped Items, plus any null placehoders for new items)
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements ICollection(Of W).Count
        Get
            ' Reading Count can change the list: with NeverEmpty on and no wrappers,
            ' EmptyListCleanup adds a placeholder first, so an empty list normally reports 1, not
            ' 0.
            If NeverEmpty AndAlso Items.Count = 0 Then EmptyListCleanup()
            Return Items.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns the Number of Items in the Source (Only Items, no null placeholder)
    ''' </summary>
    Public ReadOnly Property SourceCount As Integer Implements ITransactableWrappedObservableCollection.SourceCount
        Get
            Return Me.Source.Count
        End Get
    End Property
    Public ReadOnly Property IsCommitPending As Boolean Implements ITransactableWrappedObservableCollection.IsCommitPending
        Get
            ' Scans all of Items on each read; a single wrapper with a pending commit makes it
            ' True.
            Return Items.Any(Function(_Item) _Item.IsCommitPending)
        End Get
    End Property

    Public ReadOnly Property IsCurrentAfterLast As Boolean Implements ICollectionView.IsCurrentAfterLast
        Get
            Return View.IsCurrentAfterLast
        End Get
    End Property

    Public ReadOnly Property IsCurrentBeforeFirst As Boolean Implements ICollectionView.IsCurrentBeforeFirst
        Get
            Return View.IsCurrentBeforeFirst
        End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean Implements ICollectionView.IsEmpty
        Get
            Return View.IsEmpty
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of W).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsAddingNew As Boolean Implements IEditableCollectionView.IsAddingNew
        Get
            ' Adding is detected from the wrappers' own state, not from m_CurrentAddItem: any
            ' wrapper whose IsInitialized is False counts as the row being added.
            Return Items.Where(Function(_Item) Not _Item.IsInitialized).Any
        End Get
    End Property

    Public ReadOnly Property IsEditingItem As Boolean Implements IEditableCollectionView.IsEditingItem


        Get
            ' Any wrapper in edit mode makes this True; more than one can be editing at once.
            Dim CurrentCheck = Items.Where(Function(_Item) _Item.IsEditing).Any
            Return CurrentCheck

        End Get
    End Property


    Public Property NeverEmpty As Boolean
        Get
            Return m_NeverEmpty
        End Get
        Set(value As Boolean)
            ' Changing the flag adds or removes no placeholder by itself; the next Count read or
            ' cleanup call acts on it.
            m_NeverEmpty = value
            RaisePropertyChanged("NeverEmpty")
        End Set
    End Property

    Public ReadOnly Property CanRemove As Boolean Implements IEditableCollectionView.CanRemove
        Get
            ' Based on the source list, not on Items.
            Return SourceCount > 0
        End Get
    End Property

    Public ReadOnly Property CanAddNew As Boolean Implements IEditableCollectionView.CanAddNew
        Get
            ' Example: one wrapper editing and none uninitialized gives False, so no new row is
            ' offered until that edit ends.
            Return Not IsEditingItem AndAlso Not IsAddingNew
        End Get
    End Property

    Public ReadOnly Property CanCancelEdit As Boolean Implements IEditableCollectionView.CanCancelEdit
        Get
            Return IsEditingItem
        End Get
    End Property

    Public ReadOnly Property CanFilter As Boolean Implements ICollectionView.CanFilter
        Get
            Return View.CanFilter
        End Get
    End Property

    Public ReadOnly Property CanGroup As Boolean Implements ICollectionView.CanGroup
        Get
            Return View.CanGroup
        End Get
    End Property

    Public ReadOnly Property CanSort As Boolean Implements ICollectionView.CanSort
        Get
            Return View.CanSort
        End Get
    End Property

    Public ReadOnly Property CurrentEditItem As Object Implements IEditableCollectionView.CurrentEditItem
        Get
            ' First editing wrapper in Items order, or Nothing when none is editing.
            Return Items.Where(Function(_item) _item.IsEditing).FirstOrDefault
        End Get
    End Property

    Public ReadOnly Property CurrentTypedEditItem As W
        Get
            Return CurrentEditItem
        End Get
    End Property

    Public ReadOnly Property CurrentAddItem As W
        Get
            ' Found by scanning Items, so it can differ from m_CurrentAddItem when some other
            ' wrapper is uninitialized.
            Return Items.Where(Function(_item) Not _item.IsInitialized).FirstOrDefault
        End Get
    End Property

    Private ReadOnly Property ICurrentAddItem As Object Implements IEditableCollectionView.CurrentAddItem
        Get
            Return CurrentAddItem
        End Get
    End Property
    Public ReadOnly Property CurrentItem As Object Implements ICollectionView.CurrentItem
        Get
            Return View.CurrentItem
        End Get
    End Property

    Public ReadOnly Property CurrentPosition As Integer Implements ICollectionView.CurrentPosition
        Get
            Return View.CurrentPosition
        End Get
    End Property

    ''' <summary>
    ''' Filter, grouping, sorting and culture are set on the view current at the time; this class
    ''' copies none of them to the view built by a later InitializeSource.
    ''' </summary>
    Public Property Filter As Predicate(Of Object) Implements ICollectionView.Filter
        Get
            Return View.Filter
        End Get
        Set(value As Predicate(Of Object))
            View.Filter = value
        End Set
    End Property

    Public ReadOnly Property GroupDescriptions As ObservableCollection(Of GroupDescription) Implements ICollectionView.GroupDescriptions
        Get
            Return View.GroupDescriptions
        End Get
    End Property

    Public ReadOnly Property Groups As ReadOnlyObservableCollection(Of Object) Implements ICollectionView.Groups
        Get
            Return View.Groups
        End Get
    End Property

    Public ReadOnly Property SortDescriptions As SortDescriptionCollection Implements ICollectionView.SortDescriptions
        Get
            Return View.SortDescriptions
        End Get
    End Property

    Public Property NewItemPlaceholderPosition As NewItemPlaceholderPosition Implements IEditableCollectionView.NewItemPlaceholderPosition
        Get
            Return m_NewItemPlaceholderPosition
        End Get
        Set(value As NewItemPlaceholderPosition)
            m_NewItemPlaceholderPosition = NewItemPlaceholderPosition.AtEnd
            RaisePropertyChanged("NewItemPlaceholderPosition")
        End Set
    End Property

    Public Property Culture As Globalization.CultureInfo Implements ICollectionView.Culture
        Get
            Return View.Culture
        End Get
        Set(value As Globalization.CultureInfo)
            View.Culture = value
        End Set
    End Property
#End Region ' IEnumerableCollection
#End Region ' Properties

#Region "Events"

    ''' <summary>
    ''' Property changed event handler.
    ''' </summary>
    <NonSerialized()> _
    Public Event PropertyChanged(ByVal forwardingObject As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged


    ''' <summary>
    ''' NonSerialized keeps subscribers out of the serialized data of this Serializable class;
    ''' CollectionChanged reports changes of Items, including resets.
    ''' </summary>
    <NonSerialized()> _
    Public Event CollectionChanged(ByVal forwardingObject As Object, ByVal e As NotifyCollectionChangedEventArgs) Implements INotifyCollectionChanged.CollectionChanged
    <NonSerialized()> _
    Public Event CurrentChanged(ByVal Sender As Object, ByVal e As EventArgs) Implements ICollectionView.CurrentChanged
    <NonSerialized()> _
    Public Event CurrentChanging(ByVal Sender As Object, ByVal e As CurrentChangingEventArgs) Implements ICollectionView.CurrentChanging


    ''' <summary>
    ''' The view's currency events are relayed with the view itself as sender, not this collection.
    ''' </summary>
    Private Sub OnCurrentChanged(ByVal Sender As Object, ByVal e As EventArgs)
        RaiseEvent CurrentChanged(Sender, e)
    End Sub
    Private Sub OnCurrentChanging(ByVal Sender As Object, ByVal e As CurrentChangingEventArgs)
        RaiseEvent CurrentChanging(Sender, e)
    End Sub
    ''' <summary>
    ''' Handler attached to each new Items list; it forwards to the public overload.
    ''' </summary>
    Private Sub OnCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        OnCollectionChanged(e)
    End Sub


#End Region ' Events

#Region "Collection operations"

    ''' <summary>
    ''' Raises CollectionChanged and mirrors a change of Items into Source. A call made off the
    ''' dispatcher thread is re-run on it synchronously at Send priority, so the caller waits and
    ''' Source is updated on the UI thread.
    ''' </summary>
    Public Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)


        If m_Dispatcher IsNot Nothing AndAlso Not IsOnDispatcherThread() Then

            m_Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Send,
                     Sub() OnCollectionChanged(e))

        Else
            ' CollectionChanged is raised before the SourceChanging check, so listeners hear
            ' changes copied in from Source as well as local ones.
            RaiseEvent CollectionChanged(Me, e)

            Dim SourceChanging As Boolean = m_ReentrancyManager.Item(MonitorType.SourceChanging)
            ' A change that came from Source is not copied back; otherwise every source edit would
            ' be added to Source a second time.
            If SourceChanging Then
                TraceDebug.WriteCS("OnCollectionChanged", "SourceChanging - ", SourceChanging, "ItemChange not Checked")
                Return
            End If

            ' Opens the ItemsChanging block, which makes OnSourceCollectionChanged ignore the
            ' events raised by the Source edits below.
            Dim ReentrancyCheck As Boolean = m_ReentrancyManager.CheckReentrancy(MonitorType.ItemsChanging)
            If SourceChanging Then TraceDebug.WriteCS("OnCollectionChanged", "SourceChanging - ", SourceChanging, "ItemChangeReentrancy", ReentrancyCheck)
            TraceDebug.WriteCS("OnCollectionChanged", "SourceChanging - ", SourceChanging, "ItemChangeReentrancy", ReentrancyCheck)

            Dim NewItem As W

            Select Case e.Action
                Case NotifyCollectionChangedAction.Add
                    ' During CommitAdd the underlying item is put into Source by CommitAdd itself,
                    ' so an Add seen now is not copied again; only SourceCount is announced.
                    If m_ReentrancyManager.Item(MonitorType.CommitAdd) Then

                        RaisePropertyChanged("SourceCount")
                        m_ReentrancyManager.ExitBlock(MonitorType.ItemsChanging)
                        Return
                    Else
                        'Add All New Items to Source
                        For Each NewItem In e.NewItems
                            ' Each wrapper's Item is appended to Source, so Source order follows
                            ' arrival rather than the index carried in e.
                            Source.Add(NewItem.Item)
                        Next
                    End If

                Case NotifyCollectionChangedAction.Remove
                    'Remove All Old Items to Source
                    For Each NewItem In e.OldItems
                        ' Source.Remove drops only the first equal item, so other equal copies in
                        ' Source stay.
                        Source.Remove(NewItem.Item)
                    Next
                Case NotifyCollectionChangedAction.Reset
                    'RaiseChangeNotification for Collection Reset (Remove All)
                    m_ReentrancyManager.ExitBlock(MonitorType.ItemsChanging)
                    ' A reset of Items does not clear Source: Items is rebuilt from Source, which
                    ' is why Clear empties Source before Items.
                    InitializeSource(Me.Source)
                    Return
                ' Replace and Move land here: the old items are removed from Source and the new
                ' ones appended.
                Case Else
                    'Remove replaced Items
                    For Each NewItem In e.OldItems
                        Source.Remove(NewItem.Item)
                    Next
                    'Add replacement Items into Source
                    For Each NewItem In e.NewItems
                        Source.Add(NewItem.Item)
                    Next

            End Select
            RaisePropertyChanged("Count")
            m_ReentrancyManager.ExitBlock(MonitorType.ItemsChanging)

            ' Without a dispatcher, cleanup runs at once inside this call.
            If m_Dispatcher Is Nothing Then
                EmptyListCleanup()
                Return
            End If
            'Return functions to be invoked in background, no need to hold up collection modification.
            m_Dispatcher.BeginInvoke(Sub() EmptyListCleanup(), System.Windows.Threading.DispatcherPriority.Background, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Mirrors a change of Source into Items by wrapping each T; it runs on whichever thread Source
    ''' raised its event on.
    ''' </summary>
    Private Sub OnSourceCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)

        Dim ItemsChanging = m_ReentrancyManager.Item(MonitorType.ItemsChanging)
        ' An event caused by OnCollectionChanged editing Source is ignored, since Items already
        ' holds that change.
        If ItemsChanging Then
            TraceDebug.WriteCS("OnSourceCollectionChanged", "ItemsBlocked - ", ItemsChanging, "SourceChange not Checked")
            Return
        End If

        Dim ReentrancyCheck As Boolean = m_ReentrancyManager.CheckReentrancy(MonitorType.SourceChanging)
        If ItemsChanging Then TraceDebug.WriteCS("OnSourceCollectionChanged", "ItemsBlocked - ", ItemsChanging, "SourceChangeReentrancy", ReentrancyCheck)
        TraceDebug.WriteCS("OnSourceCollectionChanged", "ItemsBlocked - ", ItemsChanging, "SourceChangeReentrancy", ReentrancyCheck)
        Dim NewItem As T

        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                'Add All New Items to Target
                For Each NewItem In e.NewItems
                    ' Me.Add goes through Items, whose event reaches OnCollectionChanged; the open
                    ' SourceChanging block makes that call only raise CollectionChanged.
                    Me.Add(WrapItem(NewItem))
                Next
            Case NotifyCollectionChangedAction.Remove
                'Remove All Old Items to TargetNewItem
                For Each NewItem In e.OldItems
                    ' Uses Remove(T), which finds the wrapper by reference identity of its Item.
                    Me.Remove(NewItem)
                Next
            Case NotifyCollectionChangedAction.Reset
                'RaiseChangeNotification for Collection Reset
                m_ReentrancyManager.ExitBlock(MonitorType.SourceChanging)
                InitializeSource(Me.Source)
                Return
            Case Else
                'Replaced Values Synchronized into Target, Remove Old Items into TargetNewItem
                For Each NewItem In e.OldItems
                    ' A fresh wrapper is passed to Remove(W), which looks it up with Items.Remove,
                    ' so it matches an existing wrapper only if W's equality compares the wrapped
                    ' items.
                    Me.Remove(WrapItem(NewItem))
                Next 'NewItem
                'Add replacement Items into Target
                For Each NewItem In e.NewItems
                    Me.Add(WrapItem(NewItem))
                Next 'NewItem
        End Select
        RaisePropertyChanged("SourceCount")
        ' Cleanup runs while SourceChanging is still open, so a placeholder added here reaches
        ' Items but is not copied into Source.
        EmptyListCleanup()
        m_ReentrancyManager.ExitBlock(MonitorType.SourceChanging)
    End Sub

    ''' <summary>
    ''' Overridable, and every RaisePropertyChanged overload routes through it, so a derived class
    ''' can intercept all property notifications here.
    ''' </summary>
    Public Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)


        ' With no dispatcher, the notification is raised at once on the calling thread.
        If m_Dispatcher Is Nothing Then
            RaiseEvent PropertyChanged(Me, e)
            Return
        End If
        ' Otherwise property notifications are always queued at DataBind priority, even on the
        ' UI thread. Listeners see them only after the current call returns.
        m_Dispatcher.BeginInvoke(Sub()
                                     RaiseEvent PropertyChanged(Me, e)
                                 End Sub, System.Windows.Threading.DispatcherPriority.DataBind)
    End Sub


#End Region

    ''' <summary>
    ''' Names of the reentrancy blocks; each value is only a key for m_ReentrancyManager.
    ''' </summary>
    Private Enum MonitorType As Byte
        CommitAdd = 1
        BeginAdd = 2
        CommitEdit = 3
        EndEdit = 4
        EmptyListCleanup = 5
        SourceChanging = 6
        ItemsChanging = 7
    End Enum

#Region "I Enumerable"
    Public Function GetEnumerator() As IEnumerator(Of W) Implements System.Collections.Generic.IEnumerable(Of W).GetEnumerator
        ' Enumerates wrappers in Items order and ignores the view's filter and sort.
        Return Items.GetEnumerator
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' The non-generic enumerator goes through View instead, so a For Each over an untyped
        ' reference sees the filtered and sorted items.
        Return View.GetEnumerator
    End Function
#End Region


#Region "Collection IList"

    Public Sub CopyTo(ByVal array() As W, ByVal index As Integer) Implements System.Collections.Generic.ICollection(Of W).CopyTo
        Items.CopyTo(array, index)
    End Sub

    Public Overloads Sub Add(ByVal value As W) Implements System.Collections.Generic.ICollection(Of W).Add
        ' The event from Items reaches OnCollectionChanged, which appends the wrapper's Item to
        ' Source as well.
        Items.Add(value)
    End Sub
    Public Overloads Sub Add(ByVal value As T)
        ' The T is wrapped first; its value then reaches Source through OnCollectionChanged.
        Items.Add(WrapItem(value))
    End Sub
    Public Overloads Function BeginAdd() As Object Implements ITransactableWrappedObservableCollection.BeginAdd, IEditableCollectionView.AddNew
        ' AddNew starts an add with a new wrapper from WrapNewItem.
        Return BeginAdd(WrapNewItem)
    End Function
    ''' <summary>
    ''' Returns the wrapper already being added instead of starting a second one. Example: two
    ''' BeginAdd calls in a row return the same placeholder, and the wrapper passed to the second
    ''' call is not used.
    ''' </summary>
    Public Overloads Function BeginAdd(ByVal value As W) As W
        ' enter a change context
        ' if the notifier is already in a change context, return
        If m_ReentrancyManager.Item(MonitorType.CommitAdd) Then Return CurrentAddItem
        If IsAddingNew Then Return CurrentAddItem

        If value IsNot Nothing Then
            'Set The New CurrentAddItem Property
            m_CurrentAddItem = value
            ' Items.Add makes the new wrapper visible in the view and, through
            ' OnCollectionChanged, passes its Item to Source.
            Items.Add(value)
        End If
        m_ReentrancyManager.ExitBlock(MonitorType.BeginAdd)
        RaisePropertyChanged("CurrentAddItem")


        Return CurrentAddItem
    End Function

    Public Function CancelIfAddItemEquals(ByVal Value As W) As Boolean
        ' Example: Value equal to the current placeholder removes it and returns True; any other
        ' value leaves the list alone and returns False.
        If IsAddingNew AndAlso CurrentAddItem.Equals(Value) Then
            CancelAdd()
            Return True
        Else
            Return False
        End If
    End Function
    Public Sub CancelAdd() Implements ITransactableWrappedObservableCollection.CancelAdd, IEditableCollectionView.CancelNew
        ' Removal from Items reaches OnCollectionChanged and takes the item out of Source;
        ' EmptyListCleanup may then add a new placeholder at once.
        If IsAddingNew Then
            Items.Remove(m_CurrentAddItem)
            m_CurrentAddItem = Nothing
            EmptyListCleanup()
            RaisePropertyChanged("CurrentAddItem")
        End If
    End Sub

    Public Function CommitIfAddItemEquals(ByVal Value As Object) As Boolean
        If CurrentAddItem IsNot Nothing AndAlso CurrentAddItem.Equals(Value) Then
            CommitAdd()
            Return True
        Else
            Return False
        End If
    End Function
    Public Sub CommitAdd() Implements ITransactableWrappedObservableCollection.CommitAdd, IEditableCollectionView.CommitNew
        ' The open CommitAdd block also affects BeginAdd and OnCollectionChanged; CommitEdit below
        ' can call CommitAdd again for an uninitialized wrapper, and that inner call fails this
        ' check and does nothing.
        If IsAddingNew AndAlso m_ReentrancyManager.CheckReentrancy(MonitorType.CommitAdd) Then
            If CurrentAddItem IsNot Nothing Then Source.Add(CurrentAddItem.Item)
            'Call CommitEdit to be sure all Edit items get committed.
            CommitEdit()


            'Clear The New CurrentAddItem Property.
            CurrentAddItem.EndEdit()
            ' m_CurrentAddItem is cleared before the block closes and cleanup runs, so a
            ' placeholder added by that cleanup is tracked in its place.
            m_CurrentAddItem = Nothing
            m_ReentrancyManager.ExitBlock(MonitorType.CommitAdd)
            'NeverEmptyCheck
            EmptyListCleanup()
            RaisePropertyChanged("CurrentAddItem")
        End If
    End Sub


    ''' <summary>
    ''' Source is cleared before Items, so the reset raised by Items rebuilds from an empty Source
    ''' and does not restore the old content.
    ''' </summary>
    Public Sub Clear() Implements ICollection(Of W).Clear
        If m_ReentrancyManager.Item(MonitorType.CommitAdd) Then Clear()
        Source.Clear()
        Items.Clear()
        'NeverEmptyCheck
        EmptyListCleanup()
    End Sub

    Public Overloads Function Contains(ByVal value As W) As Boolean Implements System.Collections.Generic.ICollection(Of W).Contains
        Return Items.Contains(value)
    End Function
    Public Overloads Function Contains(ByVal value As T) As Boolean
        ' Compares wrapped items with default equality, unlike IndexOf(T), which needs the same
        ' reference.
        Return Items.Select(Function(_Item) _Item.Item).Contains(value)
    End Function
    Public Overloads Function Contains(ByVal item As Object) As Boolean Implements ICollectionView.Contains
        Return Items.Contains(CType(item, W))
    End Function


    Public Overloads Function IndexOf(ByVal value As W) As Integer Implements System.Collections.Generic.IList(Of W).IndexOf
        Try
            Return Items.IndexOf(value)
        Catch
        End Try
    End Function
    Public Overloads Function IndexOf(ByVal value As T) As Integer
        ' Walks Items with its own enumerator and counter; because of ReferenceEquals, an equal
        ' but distinct T is not found and gives -1.
        Dim counter As Integer = 0
        Using Items As IEnumerator(Of W) = Me.Items.GetEnumerator
            While Items.MoveNext
                If Object.ReferenceEquals(value, Items.Current.Item) Then
                    Return counter
                Else
                    counter += 1

                End If
            End While
        End Using
        Return -1
    End Function
    Public Sub Insert(ByVal index As Integer, ByVal value As W) Implements System.Collections.Generic.IList(Of W).Insert
        Me.Item(index) = value
    End Sub


    Public Overloads Function Remove(ByVal value As W) As Boolean Implements System.Collections.Generic.ICollection(Of W).Remove
        ' The removal reaches OnCollectionChanged, which takes the wrapper's Item out of Source.
        Remove = Items.Remove(value)
        'NeverEmptyCheck
        EmptyListCleanup()
    End Function
    Public Overloads Function Remove(ByVal value As T) As Boolean
        ' Example: Items wrapping a, b, c and value b gives index 1, and RemoveAt(1) then removes
        ' b's wrapper and b from Source.
        Dim Index As Integer = IndexOf(value)
        If Index = -1 Then
            Return False
        Else
            RemoveAt(IndexOf(value))
            Return True
        End If
    End Function


    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of W).RemoveAt, IEditableCollectionView.RemoveAt
        Items.RemoveAt(index)
        'NeverEmptyCheck
        EmptyListCleanup()
    End Sub
    Public Sub Remove1(ByVal item As Object) Implements IEditableCollectionView.Remove
        ' Accepts either a wrapper or an unwrapped T; any other object is ignored.
        If TypeOf item Is W Then
            Remove(CType(item, W))
        ElseIf TypeOf item Is T Then
            Remove(CType(item, T))
        End If
    End Sub

#End Region ' ICollection


#Region "Collection Specific Methods"
    ''' <summary>
    ''' Cancels each open edit and replaces a pending new row with a fresh one. The removal waits
    ''' until the loop ends because Target is a lazy query over Items. Example: a editing plus
    ''' placeholder p at index 2 gives a.CancelEdit, removal of index 2, then BeginAdd adds a new
    ''' placeholder at the end.
    ''' </summary>
    Public Sub CancelEdit() Implements IEditableCollectionView.CancelEdit
        Dim Target = Items.Where(Function(_Item) _Item.IsEditing OrElse Not _Item.IsInitialized)
        Dim IndexToRemove As Integer = -1
        For Each Item As W In Target
            If Not Item.IsInitialized Then
                IndexToRemove = IndexOf(Item)
            Else
                Item.CancelEdit()
            End If

        Next
        If IndexToRemove > -1 Then
            Items.RemoveAt(IndexToRemove)
            BeginAdd()
        End If
    End Sub

    Public Sub CommitEdit() Implements IEditableCollectionView.CommitEdit

        ' The block stops the mutual calls between CommitEdit and CommitAdd from looping.
        If Not m_ReentrancyManager.CheckReentrancy(MonitorType.CommitEdit) Then Exit Sub


        Dim Target = Items.Where(Function(_Item) _Item.IsEditing OrElse Not _Item.IsInitialized)


        For Each Item As W In Target
            'CommitEdit Handles New Items as Well as EditingItems
            If Not Item.IsInitialized Then
                ' An uninitialized wrapper is the pending new row, so it is committed as an add.
                CommitAdd()
            Else
                Item.EndEdit()
            End If
            RaisePropertyChanged("IsEditingItem")
            RaisePropertyChanged("CurrentEditItem")
        Next

        m_ReentrancyManager.ExitBlock(MonitorType.CommitEdit)
        EmptyListCleanup()

    End Sub


    Public Sub EditItem(ByVal item As Object) Implements IEditableCollectionView.EditItem
        If IsEditingItem AndAlso TypeOf item Is W Then
            CType(item, W).BeginEdit()
        End If
        RaisePropertyChanged("IsEditingItem")
        RaisePropertyChanged("CurrentEditItem")
    End Sub

    ''' <summary>
    ''' Initializes the Collection
    ''' </summary>
    Private Sub InitializeSource(ByVal value As IEnumerable(Of T))

        ' The old source's handler is removed before m_Source is replaced, since
        ' NotifyibleCollection reads m_Source.
        If m_Source.Target IsNot Nothing Then
            RemoveHandler NotifyibleCollection.CollectionChanged, AddressOf OnSourceCollectionChanged
        End If
        ' A source that raises no change events is copied into an observable list; from then on
        ' edits go to that copy, not to the caller's list.
        If TypeOf (value) Is INotifyCollectionChanged Then
            m_Source = New WeakReference(value)
        Else
            m_OwnedSource = New ThreadSafeObservableCollection(Of T)(value)
            m_Source = New WeakReference(m_OwnedSource)

        End If
        ' Source events from now on flow into OnSourceCollectionChanged.
        AddHandler NotifyibleCollection.CollectionChanged, AddressOf OnSourceCollectionChanged
        Dim NewItems As New ThreadSafeObservableCollection(Of W)

        For Each _Item In value
            NewItems.Add(WrapItem(_Item))
        Next 'Item
        ' Items is replaced before the view is rebound, so View below still names the old view
        ' while its handlers are removed.
        m_Items = NewItems
        If View IsNot Nothing Then
            RemoveHandler View.CollectionChanged, AddressOf OnCollectionChanged
            RemoveHandler View.CurrentChanged, AddressOf OnCurrentChanged
            RemoveHandler View.CurrentChanging, AddressOf OnCurrentChanging
        End If

        ' Binding the new Items list makes the CollectionViewSource build a new View, and the
        ' handlers below attach to it.
        m_CollectionViewSource.Source = Items
        ' Item changes are heard from the Items list itself, not from the view.
        AddHandler NewItems.CollectionChanged, AddressOf OnCollectionChanged
        AddHandler View.CurrentChanged, AddressOf OnCurrentChanged
        AddHandler View.CurrentChanging, AddressOf OnCurrentChanging

        ' The reset is raised inside the SourceChanging block, as a change copied in from Source:
        ' OnCollectionChanged passes it on and does not handle it as a reset of Items, which
        ' would call InitializeSource again, without end.
        Dim SourceChanging As Boolean = m_ReentrancyManager.CheckReentrancy(MonitorType.SourceChanging)
        Me.OnCollectionReset()
        If SourceChanging Then m_ReentrancyManager.ExitBlock(MonitorType.SourceChanging)
        ' Every property is announced, since after a rebuild any of them may have changed.
        RaisePropertyChanged()

    End Sub

#Region "Collection View Methods"
    Public Function DeferRefresh() As IDisposable Implements ICollectionView.DeferRefresh
        ' Forwarded to the current view, so the returned token defers only that view's refresh.
        Return View.DeferRefresh
    End Function

    Public Sub Refresh() Implements ICollectionView.Refresh
        View.Refresh()
    End Sub

    Public Function MoveCurrentTo(ByVal item As Object) As Boolean Implements ICollectionView.MoveCurrentTo
        Return View.MoveCurrentTo(item)
    End Function

    Public Function MoveCurrentToFirst() As Boolean Implements ICollectionView.MoveCurrentToFirst
        Return View.MoveCurrentToFirst
    End Function

    Public Function MoveCurrentToLast() As Boolean Implements ICollectionView.MoveCurrentToLast
        Return View.MoveCurrentToLast()
    End Function

    Public Function MoveCurrentToNext() As Boolean Implements ICollectionView.MoveCurrentToNext
        Return View.MoveCurrentToNext()
    End Function

    Public Function MoveCurrentToPosition(position As Integer) As Boolean Implements ICollectionView.MoveCurrentToPosition
        Return View.MoveCurrentToPosition(position)
    End Function

    Public Function MoveCurrentToPrevious() As Boolean Implements ICollectionView.MoveCurrentToPrevious
        Return View.MoveCurrentToPrevious()
    End Function
#End Region
#Region "Item Wrapper Methods"

    ''' <summary>
    '''  Wrapps a new Item (Does not add it to return value.  Items also need to be added to the Source from within a change block
    ''' </summary>
    Private Function WrapNewItem() As W
        ' InitializeItem lets the new wrapper set up its own new item before it is added.
        Dim NewItem As W = CType(Activator.CreateInstance(GetType(W)), W)
        NewItem.InitializeItem()
        Return NewItem
    End Function
    Private Function CreateItem() As T

        Return CType(Activator.CreateInstance(GetType(T)), T)
    End Function
    Private Function WrapItem(ByVal _Item As T) As W
        ' Unlike WrapNewItem, InitializeItem is not called; the wrapper only receives the existing
        ' item.
        Dim NewItem As W = CType(Activator.CreateInstance(GetType(W)), W)
        NewItem.Item = _Item
        Return NewItem
    End Function
    Private Function CreateEmptyWrapper() As W
        Return CType(Activator.CreateInstance(GetType(W)), W)
    End Function
    Public Function GetItemFromWrapper(ByVal value As W) As T
        Return value.Item

    End Function

#End Region

#End Region ' Collection Specific Methods

#Region "Helper Functions"
    Public Sub EmptyListCleanup()
        ' Example: removing the last row with NeverEmpty on leaves Items.Count at 0, so BeginAdd
        ' inserts a blank wrapper; with NeverEmpty off, the list stays empty.
        If NeverEmpty AndAlso Items.Count = 0 Then
            BeginAdd()

        End If
    End Sub
    Public Function GetCurrentEditItem() As IWrappedEditable Implements ITransactableWrappedObservableCollection.GetCurrentEditItem
        ' TryCast gives Nothing when no wrapper is editing or the editing wrapper does not
        ' implement IWrappedEditable.
        Return TryCast(CurrentEditItem, IWrappedEditable)
    End Function
    Public Function GetCurrentAddItem() As IWrappedEditable Implements ITransactableWrappedObservableCollection.GetCurrentAddItem
        Return TryCast(CurrentEditItem, IWrappedEditable)
    End Function


    Protected Function IsOnDispatcherThread() As Boolean
        If m_Dispatcher Is Nothing Then
            Return False
        Else
            ' Compares managed thread ids; without a dispatcher this returns False, and
            ' OnCollectionChanged checks for a dispatcher before asking.
            Return Thread.CurrentThread.ManagedThreadId = m_Dispatcher.Thread.ManagedThreadId
        End If
    End Function

    Protected Function IsDipatcherAvailable() As Boolean
        ' True only on the dispatcher's own thread, tested with CheckAccess.
        Return m_Dispatcher IsNot Nothing AndAlso m_Dispatcher.CheckAccess
    End Function

    Public Sub RaisePropertyChanged()

        ' Uses the runtime type, so a derived class's properties are covered as far as
        ' FindProperties returns them.
        For Each Property_Info In Reflection.FindProperties(Me.GetType)
            OnPropertyChanged(New PropertyChangedEventArgs(Property_Info.Name))
        Next
    End Sub
    Protected Sub RaisePropertyChanged(ParamArray PropertyNames() As String)
        For Each PropertyName In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(PropertyName))
        Next
    End Sub
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        OnPropertyChanged(New PropertyChangedEventArgs(propertyName))

    End Sub

    Private Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, ByVal item As Object, ByVal index As Integer)
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, item, index))

    End Sub
    Private Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, ByVal item As Object, ByVal index As Integer, ByVal oldIndex As Integer)
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, item, index, oldIndex))
    End Sub
    Private Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, ByVal oldItem As Object, ByVal newItem As Object, ByVal index As Integer)
        ' The Replace constructor takes the new item before the old one, so the order is swapped
        ' when building the arguments.
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, newItem, oldItem, index))
    End Sub
    Private Sub OnCollectionReset()
        ' A reset carries no items, so listeners must reread the whole collection.
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

#End Region
End Class
#End Region
