Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports Tormevo.Framework

''' <summary>
''' Central Business Logic class to manage calendar operations
''' </summary>
''' <remarks>
''' Communicates 
'''   data from data source to 
'''   search engine to the 
'''   search criteria results
'''    which goes thru the filter into the filtered bucket list
''' </remarks>
Public Class CalendarBucketManager : Implements INotifyCollectionChanged, System.ComponentModel.INotifyPropertyChanged
#Region " Constructor "
    ''' <summary>
    ''' Fields are set directly, so the initial filtered bucket gets no CollectionChanged handler;
    ''' FilteredResultChanged follows its changes only after FilteredResultsBucket is assigned.
    ''' </summary>
    Public Sub New()
        m_SearchResultsBucket = New SummaryDaySummary
        m_FilteredResultBucket = New SummaryDaySummary
        DateRangeOfCachedDataSource = New ThreadSafeObservableCollection(Of DateSpan)
    End Sub
#End Region
#Region " Data Access Properties "

#Region "      Date RangeList Collection "

    ''' <summary>
    ''' List of modified dates used to determine what data to apply to the search engine
    ''' </summary>
    ''' <remarks></remarks>
    Private Property DateRangeOfCachedDataSource As ThreadSafeObservableCollection(Of DateSpan)

    ''' <summary>
    ''' Getter for a read only collection of the daterange list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Use this property to set a daterange
    ''' </remarks>
    Public ReadOnly Property DateRangeOfCachedData() As SynchronizedReadOnlyCollection(Of DateSpan)
        Get
            ' Each call builds a new wrapper with its own lock object, so locking its SyncRoot
            ' does not coordinate with other callers.
            Return New SynchronizedReadOnlyCollection(Of DateSpan)(New Object(), DateRangeOfCachedDataSource)
        End Get
    End Property

#End Region

#Region "      Search Criteria Result Collection "

    ''' <summary>
    ''' The data returned from the search criteria
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SearchResultsBucket() As SummaryDaySummary
        Get
            If m_SearchResultsBucket Is Nothing Then
                m_SearchResultsBucket = New SummaryDaySummary
            End If
            Return m_SearchResultsBucket

        End Get
        Set(ByVal value As SummaryDaySummary)
            ' The field is stored before the notification and the refilter, so handlers see the
            ' new value. Filter must already be set, and a Nothing value is handed to the filter
            ' as is; only the getter later swaps it for an empty bucket.
            m_SearchResultsBucket = value
            RaisePropertyChanged("SearchResultsBucket")
            'Updates the filtered version of the data
            FilteredResultsBucket = Filter.GetFilteredData(value)
        End Set
    End Property
    Private m_SearchResultsBucket As SummaryDaySummary
#End Region

#Region "      Search Engine Property "

    ''' <summary>
    ''' Data Search Engine
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SearchEngine() As CalendarSearchEngineBase
        Get
            Return m_SearchEngine
        End Get
        Set(ByVal value As CalendarSearchEngineBase)
            m_SearchEngine = value
            RaisePropertyChanged("SearchEngine")
        End Set
    End Property
    Private m_SearchEngine As CalendarSearchEngineBase

#End Region

#Region "      Filtered Result Collection "

    Public Event FilteredResultChanged(ByVal value As SummaryDaySummary)

    ''' <summary>
    ''' The filtered result list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FilteredResultsBucket() As SummaryDaySummary
        Get
            If m_FilteredResultBucket Is Nothing Then
                m_FilteredResultBucket = New SummaryDaySummary()
                ' Remove-then-add leaves a single subscription on the lazily created bucket.
                RemoveHandler m_FilteredResultBucket.CollectionChanged, AddressOf OnFilterResultChanged
                AddHandler m_FilteredResultBucket.CollectionChanged, AddressOf OnFilterResultChanged
            End If
            Return m_FilteredResultBucket
        End Get
        Set(ByVal value As SummaryDaySummary)
            ' When either the old or the new bucket is Nothing, no flags are carried and the new
            ' nodes keep their own ShowNode values.
            If m_FilteredResultBucket IsNot Nothing AndAlso value IsNot Nothing AndAlso m_FilteredResultBucket IsNot value Then
                'transfer the show/hide to the new node list bucket
                If Not value.NodeList Is Nothing Then
                    ' Whenever we replace the existing NodeList, manually remove all old nodes' NodeDayCollection so their summaries remain updated.
                    '   In what cases can the existing m_FilteredResultBucket be Nothing but the existing NodeList not be Nothing?
                    For Each NewNode As Node In value.NodeList
                        ' New nodes that compare equal by = take the old node's ShowNode flag, so
                        ' show/hide choices survive a refilter; every new node is compared with
                        ' every old node.
                        For Each CurrentNode As Node In m_FilteredResultBucket.NodeList
                            If NewNode = CurrentNode Then
                                NewNode.ShowNode = CurrentNode.ShowNode
                            End If
                        Next
                    Next

                    ' BEGIN: Manually remove old nodes to keep their summaries updated
                    For Each CurrentNode As Node In m_FilteredResultBucket.NodeList
                        CurrentNode.NodeDayCollection = Nothing
                        CurrentNode = Nothing
                    Next
                    ' END.
                End If
            End If
            m_FilteredResultBucket = value
            ' A Nothing value is replaced with an empty bucket, so the getter and the steps below
            ' never see Nothing.
            If m_FilteredResultBucket Is Nothing Then
                m_FilteredResultBucket = New SummaryDaySummary()
            End If
            ' Listeners get PropertyChanged before the bucket's CollectionChanged handler is
            ' attached and before RefreshNodeList runs.
            RaisePropertyChanged("FilteredResultsBucket")
            ' Removing first keeps exactly one subscription when the same bucket is assigned
            ' again; RemoveHandler on a handler that is not attached does nothing.
            RemoveHandler m_FilteredResultBucket.CollectionChanged, AddressOf OnFilterResultChanged
            AddHandler m_FilteredResultBucket.CollectionChanged, AddressOf OnFilterResultChanged
            ' This passes the assigned value, which can be Nothing even though the stored bucket
            ' is then an empty one.
            RaiseEvent FilteredResultChanged(value)
            m_FilteredResultBucket.RefreshNodeList()
        End Set
    End Property
    Private m_FilteredResultBucket As SummaryDaySummary

#End Region

#Region "      Search Criteria Property "

    ''' <summary>
    ''' The date range and other criteria
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SearchCriteria() As CalendarSearchCriteriaBase
        Get
            Return m_SearchCriteria
        End Get
        Set(ByVal value As CalendarSearchCriteriaBase)
            ' The hook gets the new and the old criteria before the field is overwritten;
            ' OnSearchCriteriaChanged runs after listeners are notified.
            BeforeSearchCriteriaChanged(value, m_SearchCriteria)
            m_SearchCriteria = value
            RaisePropertyChanged("SearchCriteria")
            OnSearchCriteriaChanged()
        End Set
    End Property
    Private m_SearchCriteria As CalendarSearchCriteriaBase

#End Region

#Region "      Calendar Filter "

    ''' <summary>
    ''' Property prevents competition between updating data and applying the filter
    ''' </summary>
    ''' <remarks>
    ''' The filter is prone to being garbage collected by the worker thread
    ''' Use a property to access the filter so that we can hold a strong reference to prevent the garbage collection
    ''' </remarks>
    Public Property Filter() As CalendarFilterBase
        Get
            Return m_Filter
        End Get
        Set(ByVal value As CalendarFilterBase)
            m_Filter = value
            RaisePropertyChanged("Filter")
            ' Setting Nothing only raises PropertyChanged; the filtered bucket stays as it was.
            If m_Filter IsNot Nothing Then
                ' Remove-then-add keeps one subscription when the same filter is assigned again.
                RemoveHandler m_Filter.FilterUpdateApplyValues, AddressOf OnFilterUpdateApplyValues
                AddHandler m_Filter.FilterUpdateApplyValues, AddressOf OnFilterUpdateApplyValues
                If SearchResultsBucket IsNot Nothing Then
                    FilteredResultsBucket = value.GetFilteredData(SearchResultsBucket)
                End If
            End If
        End Set
    End Property
    Private m_Filter As CalendarFilterBase

#End Region

#End Region

#Region " CollectionChanged Raiser "

    ''' <summary>
    ''' NotifyCollectionChanged Event
    ''' </summary>
    ''' <remarks></remarks>
    Public Event CollectionChanged As System.Collections.Specialized.NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged

#End Region

#Region " PropertyChanged INotifyPropertyChanged "
    ''' <summary>
    ''' PropertyChanged Event
    ''' </summary>
    ''' <remarks></remarks>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Helper Method for Raising the PropertyChanged Event
    ''' </summary>
    ''' <param name="PropertyNames">Property Names that have changed</param>
    ''' <remarks></remarks>
    Protected Sub RaisePropertyChanged(ByVal ParamArray PropertyNames() As String)
        For Each PropertyName As String In PropertyNames
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
        Next
    End Sub
    Protected Sub OnPropertyChanged(ByVal args As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub
#End Region

#Region " Handlers "

    ''' <summary>
    ''' Raises a CollectionChanged event with the given arguments
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
        ' Handlers receive the filtered bucket as sender, not this manager.
        RaiseEvent CollectionChanged(Me.FilteredResultsBucket, e)
    End Sub


    ''' <summary>
    ''' Use for Add or Remove; the event args constructor throws ArgumentException for Move and
    ''' Replace.
    ''' </summary>
    Private Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, ByVal item As System.Object, ByVal index As Integer)
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, item, index))
    End Sub
    ''' <summary>
    ''' This event args form is valid only for a Move action; other actions throw ArgumentException.
    ''' </summary>
    Private Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, ByVal item As System.Object, ByVal index As Integer, ByVal oldIndex As Integer)
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, item, index, oldIndex))
    End Sub
    Private Sub OnCollectionChanged(ByVal action As NotifyCollectionChangedAction, ByVal oldItem As System.Object, ByVal newItem As System.Object, ByVal index As Integer)
        ' The event args constructor takes the new item before the old one, hence the swap against
        ' this method's parameter order; the action must be Replace.
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(action, newItem, oldItem, index))
    End Sub
    Private Sub OnCollectionReset()
        ' Reset carries no items or index, so listeners must re-read the whole filtered bucket.
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

    ''' <summary>
    ''' Handler for when the filter property changes values
    ''' </summary>
    ''' <param name="CalendarFilterBase">Contains details of update state</param>
    ''' <remarks>
    ''' Begins update of filter result property data
    ''' </remarks>
    Private Sub OnFilterUpdateApplyValues(ByRef CalendarFilterBase As CalendarFilterBase)
        ' Uses the filter passed with the event, not m_Filter, and refilters the whole search
        ' result; going through the setter carries ShowNode flags over.
        FilteredResultsBucket = CalendarFilterBase.UpdateFilteredData(SearchResultsBucket)
    End Sub


    ''' <summary>
    ''' Handles Search Criteria Change Events
    ''' </summary>
    ''' <param name="NewSearchCriteria">Criteria object</param>
    ''' <param name="OldSearchCriteria">Previous Criteria object</param>
    ''' <remarks></remarks>
    Private Sub BeforeSearchCriteriaChanged(ByVal NewSearchCriteria As CalendarSearchCriteriaBase, ByVal OldSearchCriteria As CalendarSearchCriteriaBase)
    End Sub

    Private Sub OnSearchCriteriaChanged()
        'Updates SearchCriteriaResult Property
        UpdateSearchCriteriaResult()
    End Sub

    Private Sub OnFilterResultChanged(ByVal sender As Object, ByVal args As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ' Passes the stored bucket, which is never Nothing once the setter has run.
        RaiseEvent FilteredResultChanged(Me.m_FilteredResultBucket)
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Resets the data source and all associated data sources
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        ' All three stores are cleared before a single Reset notification goes out.
        Me.DateRangeOfCachedDataSource.Clear()
        Me.SearchResultsBucket.Clear()
        Me.FilteredResultsBucket.Clear()
        OnCollectionReset()
    End Sub

    ''' <summary>
    ''' Updates the specified daterange
    ''' </summary>
    ''' <param name="UpdateDuration"></param>
    ''' <remarks>
    ''' Adds the daterange to the collection of modified dates
    ''' </remarks>
    Public Sub UpdateRange(ByVal UpdateDuration As Tormevo.Clinic.ViewModel.DateSpan)
        ' Only records the span; no data is fetched or replaced here.
        Me.DateRangeOfCachedDataSource.Add(UpdateDuration)
        Dim ListOfNewCalendarDay As IList(Of ICalendarDay) = New List(Of ICalendarDay)
        Dim ListOfNewsearchresults As IList(Of ICalendarDay) = New List(Of ICalendarDay)
    End Sub

    ''' <summary>
    ''' Adds the daterange to the cached data range collection, puts data there, and then replaces the filter.
    ''' </summary>
    ''' <param name="UpdateDuration">Duration to be updated with data</param>
    ''' <remarks></remarks>
    Public Sub ReplaceRange(ByVal UpdateDuration As Tormevo.Clinic.ViewModel.DateSpan)
        'Deals with tail end of searchcriteria
        Me.DateRangeOfCachedDataSource.Add(UpdateDuration)

        Dim Tempbucket As SummaryDaySummary


        Dim FilteredCollectionOfReplaceableItems, SearchCollectionOfReplaceableItems As IList(Of ICalendarSummary)
        ' Picks every summary whose Date lies in the half-open span: StartTime is included and
        ' EndTime is excluded, so a summary dated exactly at EndTime is kept.
        SearchCollectionOfReplaceableItems = (From _ICalendarSummary In Me.SearchResultsBucket Where UpdateDuration.DateFallsBetween(_ICalendarSummary.Date) Select _ICalendarSummary).ToList

        ' New data is fetched before old items leave the search bucket. Filter must be set,
        ' because the new data is filtered through it below.
        Tempbucket = GetData(UpdateDuration)

        ' Items to replace are materialized with ToList above, so removing them here never alters
        ' the sequence still being enumerated.
        SearchCollectionOfReplaceableItems.AsParallel.ForAll(Sub(_Bucket As ICalendarSummary)
                                                                 Me.SearchResultsBucket.Remove(_Bucket)
                                                             End Sub)

        For Each _Summary As ICalendarSummary In Tempbucket
            Me.SearchResultsBucket.Add(_Summary)
        Next

        'Filter the bucket
        Tempbucket = Me.Filter.UpdateFilteredData(Tempbucket)

        'Remove from filteredBucket all that isn't in the bucket 
        '  before replacing data in the filteredBucket.
        FilteredCollectionOfReplaceableItems = (From _ICalendarSummary In Me.FilteredResultsBucket Where UpdateDuration.DateFallsBetween(_ICalendarSummary.Date) Select _ICalendarSummary).ToList

        ' The same ToList step as above; only filtered summaries inside the span are removed.
        FilteredCollectionOfReplaceableItems.AsParallel.ForAll(Sub(_Bucket As ICalendarSummary)
                                                                   Me.FilteredResultsBucket.Remove(_Bucket)
                                                               End Sub)

        For Each _Summary As ICalendarSummary In Tempbucket
            Me.FilteredResultsBucket.Add(_Summary)
        Next

    End Sub

    Private Sub RemoveRange(ByVal UpdateDuration As Tormevo.Clinic.ViewModel.DateSpan)
    End Sub

    Private Sub AddRange(ByVal UpdateDuration As Tormevo.Clinic.ViewModel.DateSpan)
    End Sub

    Private Sub UpdateSearchCriteriaResult()
    End Sub

    ''' <summary>
    ''' Returns a new, empty summary for the given duration
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetData(ByVal UpdateDuration As DateSpan) As SummaryDaySummary
        Return New SummaryDaySummary()
    End Function
    ''' <summary>
    ''' Queries the search engine with a criteria
    ''' </summary>
    ''' <param name="Criteria">Requested search criteria</param>
    ''' <remarks></remarks>
    Public Sub Search(ByVal Criteria As CalendarSearchCriteriaBase)
        ' SearchEngine must be set. The result goes through the SearchResultsBucket setter, which
        ' refilters it, so Filter must be set too; the SearchCriteria property is neither read nor
        ' updated.
        SearchResultsBucket = SearchEngine.Search(Criteria)
    End Sub


#End Region

End Class
