Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.Collections.ObjectModel
Imports System.Collections.Generic

Partial Public Class ObservableCollectonSummary(Of T)
    Inherits ThreadSafeObservableCollection(Of ThreadSafeObservableCollection(Of T))

    ''' <summary>
    ''' Off by default, so the flattened view keeps duplicates unless IsDistinctList is set.
    ''' </summary>
    Protected m_IsDistinctList As Boolean = False
    Protected m_NewData As ThreadSafeObservableCollection(Of T)

    Public Sub New()
        MyBase.New()
        Initialized()
    End Sub
    Public Sub New(collection As IEnumerable(Of ThreadSafeObservableCollection(Of T)))
        MyBase.New()
        ' The items are copied before Initialized runs so that it can subscribe to each copied
        ' child collection.
        If (collection Is Nothing) Then Throw New ArgumentNullException("collection")
        CopyFrom(collection)
        Initialized()
    End Sub
    Public Property ItemCollection As ThreadSafeObservableCollection(Of T)
        Get
            If IsDistinctList Then
                ' Each read builds a new flattened snapshot of every child collection in order,
                ' with duplicates removed by default equality when IsDistinctList is set, and
                ' replaces the previous snapshot in m_NewData.
                m_NewData = New ThreadSafeObservableCollection(Of T)(Items.SelectMany(Of T)(Function(d) d).Distinct)
            Else
                m_NewData = New ThreadSafeObservableCollection(Of T)(Items.SelectMany(Of T)(Function(d) d))
            End If
            ' Changes made to the returned snapshot raise IsUpdatePending, which marks that
            ' PendingUpdateData holds edits not yet reflected in the children.
            AddHandler m_NewData.CollectionChanged, AddressOf OnCollectionItemCollectionChanged
            Return m_NewData
        End Get
        Set(value As ThreadSafeObservableCollection(Of T))
            m_NewData = value
            OnPropertyChanged(New PropertyChangedEventArgs("IsUpdatePending"))
        End Set
    End Property
    Public Property IsDistinctList As Boolean
        Get
            Return m_IsDistinctList
        End Get
        Set(value As Boolean)
            m_IsDistinctList = value
        End Set
    End Property
    Public ReadOnly Property PendingUpdateData As IEnumerable(Of T)
        Get
            ' If ItemCollection has never been read or set, an empty list is returned.
            If (m_NewData Is Nothing) Then
                Return New System.Collections.Generic.List(Of T)
            Else
                Return m_NewData
            End If
        End Get
    End Property
    Protected Sub OnPropertyItemChanged(Sender As Object, e As PropertyChangedEventArgs)
        ' Notifications about ItemCollection itself are ignored, so that raising one does not
        ' trigger another in a loop.
        If e.PropertyName = "ItemCollection" Then Return
        OnDerivedPropertyChanged(Me, New PropertyChangedEventArgs("ItemCollection"))
    End Sub
    Protected Sub OnCollectionItemChanged(Sender As Object, e As NotifyCollectionChangedEventArgs)
        OnDerivedCollectionChanged(Sender, e)
        ' Any change in a child also changes the flattened view, so ItemCollection is reported as
        ' changed too.
        OnDerivedPropertyChanged(Me, New PropertyChangedEventArgs("ItemCollection"))
    End Sub
    Protected Sub OnCollectionItemCollectionChanged(Sender As Object, e As NotifyCollectionChangedEventArgs)
        OnPropertyChanged(New PropertyChangedEventArgs("IsUpdatePending"))
    End Sub
    Public Shadows Sub Add(item As ThreadSafeObservableCollection(Of T))
        MyBase.Add(item)
        ' Children added through this method drop the OnDerived handlers and get the summary
        ' handlers instead, so their changes also report ItemCollection as changed; children added
        ' through Insert keep only the OnDerived handlers.
        RemoveHandler item.CollectionChanged, AddressOf OnDerivedCollectionChanged
        RemoveHandler item.PropertyChanged, AddressOf OnDerivedPropertyChanged
        AddHandler item.CollectionChanged, AddressOf OnCollectionItemChanged
        AddHandler item.PropertyChanged, AddressOf OnPropertyItemChanged
    End Sub
    Protected Overrides Sub InsertItem(index As Integer, item As ThreadSafeObservableCollection(Of T))
        MyBase.InsertItem(index, item)
        AddHandler item.CollectionChanged, AddressOf OnDerivedCollectionChanged
        AddHandler item.PropertyChanged, AddressOf OnDerivedPropertyChanged
    End Sub
    ' Belated initialization as I don't want to solely rely upon Clear being called.
    Protected Overrides Sub Initialized()
        MyBase.Initialized()
        ' Existing children, such as those copied by the constructor, are subscribed here, and the
        ' instance also listens to its own PropertyChanged.
        For Each item As ThreadSafeObservableCollection(Of T) In Items
            AddHandler item.CollectionChanged, AddressOf OnCollectionItemChanged
        Next
        AddHandler PropertyChanged, AddressOf OnPropertyItemChanged
    End Sub
End Class
