' Keeps one user-selectable filter over calendar summary data, holding a list of values of type T
' that can each be switched on or off. Update asks ListFilter for the values available in the
' incoming data, rebuilds FilteredItems with their on/off state, then passes the data and the
' switched-on values to Condition and returns its result. Refresh wraps Update with the Refreshing
' flag. While Refreshing or Updating is set, list and selection changes do not raise
' FilterContextChanged, so listeners hear only about changes the user makes between runs. An
' inactive filter returns its input untouched.
Option Strict On
Option Explicit On

Imports System.Windows.Threading
Imports System.ComponentModel
Imports Tormevo.Framework

Public Class CalendarFilterCondition(Of T)
    Implements INotifyPropertyChanged, ICalendarFilterCondition

    Private m_IsActive As Boolean = False

    Public Property IsActive As Boolean Implements ICalendarFilterCondition.IsActive
        Get
            Return m_IsActive
        End Get
        Set(value As Boolean)
            m_IsActive = value
            RaisePropertyChanged("IsActive")
        End Set
    End Property

    Public ReadOnly Property FilterType As Type
        Get
            Return GetType(T)
        End Get
    End Property

    ''' <summary>
    ''' True while either Refresh or Update is running.
    ''' </summary>
    Public ReadOnly Property IsFiltering As Boolean
        Get
            If Refreshing Or Updating Then
                Return True
            End If
            Return False
        End Get
    End Property

    Private m_Refreshing As Boolean = False
    Public Property Refreshing As Boolean
        Get
            Return m_Refreshing
        End Get
        Set(value As Boolean)
            ' IsFiltering is raised here only when Updating is False, because with Updating True
            ' the combined value stays True whichever way this flag moves.
            If value <> m_Refreshing Then
                m_Refreshing = value
                RaisePropertyChanged("Refreshing")
                If Not Updating Then
                    RaisePropertyChanged("IsFiltering")
                End If
            End If
        End Set
    End Property

    Private m_Updating As Boolean = False
    Public Property Updating As Boolean
        Get
            Return m_Updating
        End Get
        Set(value As Boolean)
            If m_Updating <> value Then
                m_Updating = value
                RaisePropertyChanged("Updating")
                If Not Refreshing Then
                    RaisePropertyChanged("IsFiltering")
                End If
            End If
        End Set
    End Property

    Private m_AllItemsSelectedByDefault As Boolean = False
    Public Property AllItemsSelectedByDefault As Boolean
        Get
            Return m_AllItemsSelectedByDefault
        End Get
        Set(value As Boolean)
            m_AllItemsSelectedByDefault = value
            RaisePropertyChanged("AllItemsSelectedByDefault")
        End Set
    End Property

    ''' <summary>
    ''' Keys that were switched on when items were built, so a value that drops out of the data and
    ''' later returns comes back switched on.
    ''' </summary>
    Private m_LastUpdatedSelectedItems As IList(Of T) = New List(Of T)

    Private m_DefaultSelectedItems As IList(Of T)
    Public Property DefaultSelectedItems As IList(Of T)
        Get
            ' Created on first read, so callers can add to it without a null check.
            If m_DefaultSelectedItems Is Nothing Then
                m_DefaultSelectedItems = New List(Of T)
            End If
            Return m_DefaultSelectedItems
        End Get
        Set(value As IList(Of T))
            m_DefaultSelectedItems = value
        End Set
    End Property

    Public ReadOnly Property SelectedItems As IEnumerable(Of ConditionalListItem(Of T))
        Get
            Return GetSelectedItems()
        End Get
    End Property

    Public Property SelectedValues As IEnumerable(Of T)
        Get
            ' Runs lazily against the current FilteredItems each time it is read.
            Return (From Item In FilteredItems Where Item.Apply).Select(Function(Item) Item.Value)
        End Get
        Set(value As IEnumerable(Of T))
            ' ToList snapshots the collection before its items are changed; every item is switched
            ' off first, so values that are not passed in end up off.
            For Each item In FilteredItems.ToList
                item.Apply = False
            Next
            For Each Selected In value.ToList
                ' A value can match more than one item, and each match is switched on; values with
                ' no matching item are ignored.
                For Each Item In FilteredItems.Where(Function(x) x.Value.Equals(Selected)).ToList()
                    Item.Apply = True
                Next
            Next
            RaisePropertyChanged("SelectedValues")
        End Set
    End Property

    Private m_Condition As Func(Of SummaryDaySummary, IEnumerable(Of T), SummaryDaySummary)
    Public Property Condition As Func(Of SummaryDaySummary, IEnumerable(Of T), SummaryDaySummary)
        Get
            Return m_Condition
        End Get
        Set(value As Func(Of SummaryDaySummary, IEnumerable(Of T), SummaryDaySummary))
            m_Condition = value
            RaisePropertyChanged("Condition")
        End Set
    End Property

    Private m_ListFilter As Func(Of SummaryDaySummary, IDictionary(Of T, String))
    Public Property ListFilter As Func(Of SummaryDaySummary, IDictionary(Of T, String))
        Get
            Return m_ListFilter
        End Get
        Set(value As Func(Of SummaryDaySummary, IDictionary(Of T, String)))
            m_ListFilter = value
            RaisePropertyChanged("ListFilter")
        End Set
    End Property

    Private m_FilteredItems As New ThreadSafeObservableCollection(Of ConditionalListItem(Of T))
    Public Property FilteredItems As ThreadSafeObservableCollection(Of ConditionalListItem(Of T))
        Get
            If m_FilteredItems Is Nothing Then
                m_FilteredItems = New ThreadSafeObservableCollection(Of ConditionalListItem(Of T))
            End If
            Return m_FilteredItems
        End Get
        Set(value As ThreadSafeObservableCollection(Of ConditionalListItem(Of T)))
            ' Replacing the collection raises change notice for both the list and the selection
            ' derived from it, but the context event is held back during Refresh or Update.
            m_FilteredItems = value
            RaisePropertyChanged("FilteredItems", "SelectedItems")
            If Not Refreshing And Not Updating Then
                RaiseEvent FilterContextChanged(Me)
            End If
        End Set
    End Property

    Public Delegate Sub FilterContextChangedEventHandler(sender As Object)
    Public Event FilterContextChanged As FilterContextChangedEventHandler

    Public Sub New()
        MyBase.New()
        ' Only the collection present at construction is subscribed here.
        AddHandler FilteredItems.CollectionChanged, AddressOf OnFilteredItemsChanged
    End Sub

    Protected Sub OnFilteredItemsChanged(Sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        If Refreshing Or Updating Then
            ' Changes made while Refresh or Update rebuilds the list are not user changes, so they
            ' raise no event.
            Return 'Ignore until we finish 
        End If
        RaiseEvent FilterContextChanged(Me)
    End Sub

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Protected Sub RaisePropertyChanged(ParamArray PropertyNames() As String)
        ' One PropertyChanged event per name, in the order given.
        For Each Name In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(Name))
        Next
    End Sub

    Protected Sub OnPropertyChanged(args As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub

    Public Function Refresh(FilterResultData As SummaryDaySummary) As SummaryDaySummary Implements ICalendarFilterCondition.Refresh
        ' An inactive filter leaves the data as it is and leaves the flags unset.
        If Not IsActive Then Return FilterResultData
        ' Refreshing stays True across the whole of Update, so both flags hold back
        ' FilterContextChanged during the run.
        Refreshing = True
        Dim Result = Update(FilterResultData)
        Refreshing = False
        Return Result
    End Function

    Public Function Update(FilterResultData As SummaryDaySummary) As SummaryDaySummary Implements ICalendarFilterCondition.Update
        ' Checked again so a direct call to Update also skips an inactive filter.
        If Not IsActive Then Return FilterResultData
        Updating = True
        'Populate the filter items, filtered by previous filters.
        UpdateFilteredItems(FilterResultData)
        'Now filter.
        Filter(FilterResultData)
        'Return the filtered data.
        Updating = False
        ' Filter takes its argument ByRef, so this parameter now holds the result of Condition
        ' rather than the original input.
        Return FilterResultData
    End Function

    Public Function GetSelectedItems() As IEnumerable(Of ConditionalListItem(Of T))
        Return FilteredItems.Where(Function(item As ConditionalListItem(Of T)) item.Apply)
    End Function

    Public Function GetFilteredItemByValue(value As T) As ConditionalListItem(Of T)
        Dim Results As IEnumerable(Of ConditionalListItem(Of T)) = FilteredItems.Where(Function(item As ConditionalListItem(Of T)) item.Value.Equals(value))
        ' Nothing when no item has this value; otherwise the first match.
        If Results.Count = 0 Then Return Nothing
        Return Results(0)
    End Function

    Public Sub OnAppliedChanged(item As Object)
        ' Held back only while Update runs, since switching items on during a rebuild is not a
        ' user action.
        If Updating Then
            Return
        End If
        RaiseEvent FilterContextChanged(Me)
    End Sub

    Protected Sub UpdateFilteredItems(FilterResultData As SummaryDaySummary)
        'ONLY Change the items we are capable of filtering with on the toolbar.
        Dim ListItems As IEnumerable(Of KeyValuePair(Of T, String)) = ListFilter(FilterResultData)
        ' Built as a separate list so the bound collection is swapped in one step rather than
        ' cleared and refilled.
        Dim FilteredItems As New ThreadSafeObservableCollection(Of ConditionalListItem(Of T))
        'Main filtered items ListBox items
        For Each ListItem As KeyValuePair(Of T, String) In ListItems
            If Not FilteredItems.Where(Function(x) x.Value.Equals(ListItem)).Any Then
                'Not in filtered items list
                'We are keeping track of all the items that we can have across filters, so even if not 
                'in this particular list, still keep track...unless, it's a non-default filter item
                'or it is part of the default selection of filter items.
                If m_LastUpdatedSelectedItems.Contains(ListItem.Key) OrElse AllItemsSelectedByDefault OrElse DefaultSelectedItems.Contains(ListItem.Key) Then
                    FilteredItems.Add(New ConditionalListItem(Of T) With {.Apply = True, .Name = ListItem.Value, .ItemValue = ListItem.Key})
                    m_LastUpdatedSelectedItems.AddUniqueItem(ListItem.Key)
                Else
                    FilteredItems.Add(New ConditionalListItem(Of T) With {.Apply = False, .Name = ListItem.Value, .ItemValue = ListItem.Key})
                End If
            End If
        Next
        'Item is new, lets replace the complete range
        If FilteredItems.Any() AndAlso (FilteredItems.Count <> Me.FilteredItems.Count OrElse Not FilteredItems.All(Function(x) Me.FilteredItems.Any(Function(y) y.Value.Equals(x.Value)))) Then
            Me.FilteredItems = FilteredItems
        End If
        'Lets now re-subscribe to the updated events (essentially OnAppliedChanged)
        For Each Item In Me.FilteredItems
            ' Removing before adding keeps each item at one subscription when the same items
            ' survive repeated updates.
            RemoveHandler Item.AppliedChanged, AddressOf OnAppliedChanged
            AddHandler Item.AppliedChanged, AddressOf OnAppliedChanged
        Next
    End Sub

    Protected Function Filter(ByRef FilterResultData As SummaryDaySummary) As SummaryDaySummary
        ' Assigns back through ByRef so the caller's variable receives the filtered result as well
        ' as the return value.
        FilterResultData = Condition(FilterResultData, SelectedValues)
        Return FilterResultData
    End Function

End Class
