' Wraps one CalendarBucketManager, created with the instance, and re-exposes its search engine,
' criteria, filter, search results and filtered results under this class's own property names, so
' bindings can target a single object. The constructor subscribes to the bucket manager's
' notifications, and OnBucketPropertyChanged translates bucket property names into this class's
' names before re-raising them. A change of the filtered bucket therefore surfaces both as
' FilteredResult and as the parameterless FilteredResultChanged event. Search and the setters pass
' straight through to the bucket manager, which does the filtering and raises the original
' notifications.
Imports System.ComponentModel
Imports Tormevo.Framework


''' <summary>
''' Manages the calendar
''' </summary>
''' <remarks></remarks>
Public Class CalendarResultSetManager : Implements INotifyPropertyChanged
#Region " Constructor "
    ''' <summary>
    ''' Subscribing here works because the field initializer below has already created the bucket
    ''' manager, and since BucketManager is read-only the handlers stay attached to that same
    ''' instance.
    ''' </summary>
    Public Sub New()
        AddHandler Me.BucketManager.CollectionChanged, New System.Collections.Specialized.NotifyCollectionChangedEventHandler(AddressOf OnBucketCollectionChanged)

        AddHandler Me.BucketManager.PropertyChanged, New PropertyChangedEventHandler(AddressOf OnBucketPropertyChanged)
    End Sub
#End Region

#Region " Properties "

    Public ReadOnly Property BucketManager() As CalendarBucketManager
        Get
            Return m_BucketManager
        End Get
    End Property
    Private m_BucketManager As CalendarBucketManager = New CalendarBucketManager()
    Public Property FilteredResult() As SummaryDaySummary
        Get
            Return m_BucketManager.FilteredResultsBucket
        End Get
        Set(ByVal value As SummaryDaySummary)
            m_BucketManager.FilteredResultsBucket = value
        End Set
    End Property
    ''' <summary>
    ''' Carries no arguments, so subscribers read FilteredResult to get the new bucket.
    ''' </summary>
    Public Event FilteredResultChanged()

    Public Property SearchCriteriaResult() As SummaryDaySummary
        Get
            Return m_BucketManager.SearchResultsBucket
        End Get
        Set(ByVal value As SummaryDaySummary)
            m_BucketManager.SearchResultsBucket = value
            ' The bucket manager's setter already raises SearchResultsBucket, which
            ' OnBucketPropertyChanged maps to SearchCriteriaResult, so listeners get this name
            ' once from that mapping and once from this line.
            RaisePropertyChanged("SearchCriteriaResult")
        End Set
    End Property
#End Region

#Region " Object aggrigation - Exposes BucketManger properties "
    ''' <summary>
    ''' Datasource search engine
    ''' Exposes the BucketManager.SearchEngine Property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SearchEngine() As CalendarSearchEngineBase
        Get
            Return BucketManager.SearchEngine
        End Get
        Set(ByVal value As CalendarSearchEngineBase)
            BucketManager.SearchEngine = value
        End Set
    End Property
    Public Property SearchCriteria() As CalendarSearchCriteriaBase
        Get
            Return BucketManager.SearchCriteria
        End Get
        Set(ByVal value As CalendarSearchCriteriaBase)
            BucketManager.SearchCriteria = value
        End Set
    End Property
    Public Property Filter() As CalendarFilterBase
        Get
            Return BucketManager.Filter
        End Get
        Set(ByVal value As CalendarFilterBase)
            BucketManager.Filter = value
        End Set
    End Property
#End Region
#Region " Property Changed EVENT "
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged once for each property that FindProperties returns for the runtime
    ''' type, letting bindings refresh every value in one call.
    ''' </summary>
    Public Sub RaisePropertyChanged()
        For Each _property As System.Reflection.PropertyInfo In Tormevo.Framework.Reflection.FindProperties(Me.GetType())
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(_property.Name))
        Next
    End Sub
    Protected Sub RaisePropertyChanged(ByVal ParamArray PropertyNames() As String)
        For Each PropertyName As String In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(PropertyName))
        Next
    End Sub
    Protected Sub OnPropertyChanged(ByVal args As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub
#End Region

#Region " Handlers "

    ''' <summary>
    ''' Collection-change notifications from the bucket manager produce nothing here; only property
    ''' changes are forwarded.
    ''' </summary>
    Public Sub OnBucketCollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
    End Sub
    Public Sub OnBucketPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' FilteredResultsBucket becomes FilteredResult and SearchResultsBucket becomes
        ' SearchCriteriaResult; the three names both classes share pass through unchanged, and any
        ' other name is dropped.
        Select Case e.PropertyName
            Case "FilteredResultsBucket"
                Me.RaisePropertyChanged("FilteredResult")
                RaiseEvent FilteredResultChanged()
            Case "SearchResultsBucket"
                Me.RaisePropertyChanged("SearchCriteriaResult")
            Case "SearchEngine", "SearchCriteria", "Filter"
                RaisePropertyChanged(e.PropertyName)
        End Select
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Queries the search engine with a criteria
    ''' </summary>
    ''' <param name="Criteria">Requested search criteria</param>
    ''' <remarks></remarks>
    Public Sub Search(ByVal Criteria As CalendarSearchCriteriaBase)
        ' The bucket manager stores the engine's result in SearchResultsBucket, whose setter
        ' refilters it and raises the notifications mapped above.
        BucketManager.Search(Criteria)
    End Sub
#End Region


End Class
