Imports System.Windows.Threading
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.Windows

''' <summary>
''' Create a virtual list which has a combination of lists. This object should be used to add and remove containers AFTER the object has been set as a datasource
''' </summary>
Public Class ConvertableCompositeCollectionSummary(Of T)
    Implements INotifyCollectionChanged, INotifyPropertyChanged, IEnumerable(Of T), IList(Of T)

    Private m_Dispatcher As Dispatcher
    Private m_CompositeSource As ThreadSafeObservableCollection(Of ConvertableCompositCollection(Of T))
    Private m_PauseCollectionUpdates As Boolean = False
    Private m_PersistantValues As IList(Of T) = New List(Of T) 'This list of objects can be held in the context of this object and be referenced so that the same object instance is on the same or different lists

#Region "Consructor"

    Public Sub New()
        'This assumes that the constructor is only called from the Main UI thread
        m_Dispatcher = If(Application.Current Is Nothing, Nothing, Application.Current.Dispatcher)
        m_CompositeSource = New ThreadSafeObservableCollection(Of ConvertableCompositCollection(Of T))
    End Sub

#End Region
#Region "Properties"
    ''' <summary>
    ''' If true, the binding engine should not pick up collection changes as they occur. This is useful if large numbers of items are being changed at once.
    ''' </summary>
    Public Property PauseCollectionUpdates As Boolean
        Get
            Return m_PauseCollectionUpdates
        End Get
        Set(value As Boolean)
            m_PauseCollectionUpdates = value
            UpdatePersistantValues()
            RaisePropertyChanged("PauseCollectionUpdates")
        End Set
    End Property
    Public ReadOnly Property ToList As IList(Of T)
        Get
            Return AsEnumerable.ToList
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the persistant values to be updated in the composite source before anything else in the UpdatePersistantValues method
    ''' </summary>
    Public Property PersistantValues As IList(Of T)
        Get
            Return m_PersistantValues
        End Get
        Set(value As IList(Of T))
            m_PersistantValues = value
            RaisePropertyChanged("PersistantValues")

            'Add missing items
            UpdatePersistantValues()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the composite source for the object. The composite source contains the lists of objects being interacted with
    ''' </summary>
    Public Property CompositeSource As ThreadSafeObservableCollection(Of ConvertableCompositCollection(Of T))
        Get
            Return m_CompositeSource
        End Get
        Set(value As ThreadSafeObservableCollection(Of ConvertableCompositCollection(Of T)))
            m_CompositeSource = value
            AddHandler value.CollectionChanged, AddressOf OnCompositeSourceChanged 'This will add a handler no matter what to the collection passed
            RaisePropertyChanged("CompositeSource", "Count")
        End Set
    End Property
    ''' <summary>
    ''' enumerate over the objects in all sub collections
    ''' </summary>
    Public ReadOnly Property AsEnumerable As IEnumerable(Of T)
        Get
            Return m_CompositeSource.SelectMany(Function(Item) Item)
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
            Return AsEnumerable.ToList.Item(index)
        End Get
        Set(value As T)
            AsEnumerable.ToList.Item(index) = value
            RaisePropertyChanged("CompositeSource")
        End Set
    End Property


#End Region
#Region "INotifyPropertyChanged Code"

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged 'Notifys the binding that the value has changed

    ''' <summary>
    ''' Calls a Property Changed notification event for all public properties in the current class type
    ''' </summary>
    Public Sub RaisePropertyChanged()
        For Each _Prop As System.Reflection.PropertyInfo In Reflection.FindProperties(Me.GetType)
            RaisePropertyChanged(_Prop.Name)
        Next
    End Sub
    ''' <summary>
    ''' Calls a Property Changed notification event for any number of property names passed to the function
    ''' </summary>
    ''' <param name="PropertyNames">The list of property names to be invoked for a property change notification</param>
    Protected Sub RaisePropertyChanged(ParamArray PropertyNames() As String)
        For Each _PropName In PropertyNames
            OnPropertyChanged(Me, New PropertyChangedEventArgs(_PropName))
        Next
    End Sub

    Public Sub OnPropertyChanged(Sender As Object, e As PropertyChangedEventArgs)
        If m_Dispatcher IsNot Nothing AndAlso m_Dispatcher.CheckAccess = False Then
            m_Dispatcher.BeginInvoke(New Action(Sub() RaiseEvent PropertyChanged(Me, e)), DispatcherPriority.DataBind)
        Else
            RaiseEvent PropertyChanged(Me, e)
        End If
    End Sub
#End Region
#Region "INotifyCollectionChanged Code"

    Public Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged

    ''' <summary>
    ''' This function raises the collection changed event for both the dispatcher and undispatcher threads 
    ''' depending on the thread from which this function was called. Since threads are managed, 
    ''' only one thread is ever executing, this function could be executed multiple times concurrently from 
    ''' two different threads and due to thread management from the dispatcher when idle max priority will always 
    ''' be allowed to execuete over data bind functionality. WPF internally raises the property changed and the 
    ''' collection changed references from within menu commands. Due to the functioning of the dispatcher, when an 
    ''' async operation is created either directly or indirectly within this method it may occasionally cause the 
    ''' dispatcher thread to change and any code executing on the undispatcher thread is concurrently executed on
    ''' the dispatchers thread. This triggers the Observable collection to be re-created. This is likely due to a
    ''' the dispatcher sending the collection changed event and the undispatched thread refreshing the collection prior
    ''' to the dispatcher being able to gather and send the collection.
    ''' </summary>
    ''' <param name="sender">The object raising the event (usually the first argument to a function when raising an event)</param>
    ''' <param name="e">The argument fro the event being raised</param>
    Public Sub OnCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        If m_Dispatcher IsNot Nothing AndAlso m_Dispatcher.CheckAccess = False Then 'If we are not on the main UI thread
            m_Dispatcher.BeginInvoke(New Action(Sub() RaiseEvent CollectionChanged(Me, e)), DispatcherPriority.DataBind)
        Else
            RaiseEvent CollectionChanged(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' When the dispatcher object (aka: The composite source collection) changes, run the function below
    ''' </summary>
    Public Sub OnCompositeSourceChanged(Sender As Object, e As NotifyCollectionChangedEventArgs)
        If PauseCollectionUpdates = False Then
            OnCollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset)) 'Redraw the whole container
            UpdatePersistantValues() 'Add any missing values
            RaiseCollectionAndCountChanged() 'Let the application know that is should update the collection too
        End If
    End Sub
    ''' <summary>
    ''' Checks updating of the visible collection when the container that is being viewed reports that it has changed its contents
    ''' </summary>
    Public Sub OnContainerCollectionChanged(Sender As Object, e As NotifyCollectionChangedEventArgs)
        If PauseCollectionUpdates = False Then
            OnCollectionChanged(Me, e)
            RaiseCollectionAndCountChanged() 'Let the application know that is should update the collection too
        End If
    End Sub
    ''' <summary>
    ''' Raises the property changed and the collection changed events resetting the collection and the count at the same time
    ''' </summary>
    Protected Sub RaiseCollectionAndCountChanged()
        'Make an update to the collection property
        RaisePropertyChanged("CollectionChanged", "Count")
    End Sub
#End Region
#Region "Add items data from object to master collection"

    ''' <summary>
    ''' Add any missing values from the persistant list of values
    ''' </summary>
    Public Sub UpdatePersistantValues()
        For Each Item As T In m_PersistantValues
            Add(Item)
        Next
    End Sub
#End Region
#Region "Add methods"

    Public Function Add(item As T) As Boolean

        For Each _Collection In m_CompositeSource
            If _Collection.Add(item) Then
                RaiseCollectionAndCountChanged()
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Adds another container to the current collection. The next collection is added to the end of the composite collection
    ''' </summary>
    ''' <param name="Container">The next collection container</param>
    ''' <remarks></remarks>
    Public Sub AddContainer(ByVal Container As ConvertableCompositCollection(Of T))
        m_CompositeSource.Add(Container)
        AddHandler Container.CollectionChanged, AddressOf OnContainerCollectionChanged
        Dim UpdateView As Boolean = Container.Count > 0
        If UpdateView Then OnContainerCollectionChanged(Container, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, CType(Container.ToList, IList))) 'Create last instances of composite view and changed view
        RaiseCollectionAndCountChanged()
    End Sub

#End Region
#Region "Add methods with no update notification !!! Currently only addwithoutnotification has been added because the Removewithoutnotification is not needed"

    ''' <summary>
    ''' Add a value to the effective collection but do not raise a notification event. This is useful if you are adding values and then calling a notification event at the end of the update (many additions or removal before refreshing the view)
    ''' </summary>
    ''' <param name="item">The item to be added to the collection</param>
    Public Sub AddWithoutNotification(item As T) Implements ICollection(Of T).Add
        Add(item)
    End Sub

#End Region
#Region "Remove Item Methods"

    Public Overridable Sub RemoveContainer(ByVal Container As ConvertableCompositCollection(Of T))
        m_CompositeSource.Remove(Container)
        RemoveHandler Container.CollectionChanged, AddressOf OnContainerCollectionChanged
        OnCollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
        RaiseCollectionAndCountChanged()
    End Sub

#End Region
#Region "IList Methods"

    Public Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf
        Return AsEnumerable.ToList.IndexOf(item)
    End Function

    Public Sub Insert(index As Integer, item As T) Implements IList(Of T).Insert
        Add(item)
    End Sub
#End Region
#Region "Contains, Clear, Remove, CopyTo, GetEnumerator"

    Public Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
        Return AsEnumerable.Contains(item)
    End Function

    Public Sub Clear() Implements ICollection(Of T).Clear
        PauseCollectionUpdates = True
        For Each _Collection In m_CompositeSource
            _Collection.Clear()
        Next
        PauseCollectionUpdates = False
        OnCollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
        RaiseCollectionAndCountChanged()
    End Sub

    Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
        If m_CompositeSource.Any(Function(_Collection) _Collection.Remove(item)) Then
            RaiseCollectionAndCountChanged()
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub RemoveAt(index As Integer) Implements IList(Of T).RemoveAt
        Remove(Item(index))
    End Sub

    Public Sub CopyTo(array() As T, arrayIndex As Integer) Implements ICollection(Of T).CopyTo
        AsEnumerable.ToArray.CopyTo(array, arrayIndex)
    End Sub

    Public Function GetEnumeratorOf() As IEnumerator(Of T)
        Return AsEnumerable.GetEnumerator
    End Function

    Private Function IEnumerable_GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
        Return GetEnumeratorOf()
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumeratorOf()
    End Function


#End Region

#Region "Dispatcher and thread queries"

    Protected Function IsOnDispatcherThread() As Boolean
        If m_Dispatcher Is Nothing Then Return False
        Return System.Threading.Thread.CurrentThread.ManagedThreadId = m_Dispatcher.Thread.ManagedThreadId
    End Function
    ''' <summary>
    ''' Determines is a dispatcher is available for use
    ''' </summary>
    ''' <returns>True if the object has an accessible dispatcher</returns>
    Protected Function IsDipatcherAvailable() As Boolean
        If m_Dispatcher Is Nothing OrElse m_Dispatcher.CheckAccess = False Then
            Return False
        End If
        Return True
    End Function
#End Region 'Dispatcher and thread queries

End Class
