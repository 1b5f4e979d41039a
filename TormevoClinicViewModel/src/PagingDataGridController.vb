' Pages a data source for a grid. Callers supply delegates that return a record count and one page
' of records for a given offset, size and sort list, and can also supply one that returns a
' preview string for each page. UpdatePage drives each refresh: it re-reads the count, clamps the
' page number, serves the page from a dictionary cache or from the page delegate, hands prefetch
' of nearby pages to a background task and loads previews once. The cache is shared with that task
' under one lock. The generic subclass sends the same calls through delegates that also take a
' filter.
Imports Tormevo.Model

Public Class PagingDataGridController
    Inherits ViewModelBase

    ''' <summary>
    ''' Records per page until PageSize is set.
    ''' </summary>
    Protected Const DefaultPageSize As Integer = 20
    ''' <summary>
    ''' Pages on each side of the current page that the background prefetch loads.
    ''' </summary>
    Protected Const DefaultPageCacheDelta As Integer = 1


#Region " Public Declarations "

    Public Delegate Function GetPageDelegate(startRecord As Integer, recordCount As Integer, sortFields As List(Of SortDescription)) As System.Collections.IEnumerable
    Public Delegate Function GetPreviewsDelegate(pageSize As Integer, recordCount As Integer, sortFields As List(Of SortDescription)) As IDictionary(Of Integer, String)
    Public Delegate Function GetRecordCountDelegate() As Integer
    Public Event PrePageUpdate()
    Public Event PageUpdated(ByVal page As System.Collections.IEnumerable)
    Public Delegate Sub PageNumberChangedEventHandler(pageNumber As Integer)
    Public Event PageNumberChanged As PageNumberChangedEventHandler 'The current page number has changed
    Public Delegate Sub PageCountChangedEventHandler(pageCount As Integer)
    Public Event PageCountChanged As PageCountChangedEventHandler 'The total page count has changed
    Public Delegate Sub PagePreviewsChangedEventHandler(previews As IDictionary(Of Integer, String))
    Public Event PagePreviewsChanged As PagePreviewsChangedEventHandler
    ''' <summary>
    ''' When False, UpdatePage never asks for previews.
    ''' </summary>
    Public Property ShowPreviews As Boolean = True


    Public Property PageNumber As Integer
        Get
            Return m_PageNumber
        End Get
        Set(value As Integer)
            If value > PageCount Then value = PageCount
            If (value <= PageCount And value > 0) Then
                m_PageNumber = value
                UpdatePage()
                RaiseEvent PageNumberChanged(PageNumber)
            Else
                Throw New ArgumentOutOfRangeException("PageNumber", String.Format("PageNumber must be between 1 and {0}", PageCount))
            End If
        End Set
    End Property
    Public ReadOnly Property PageCount As Integer
        Get
            If (RecordCount > PageSize And PageSize > 0) Then
                Return CInt(Math.Ceiling(RecordCount / PageSize))
            Else
                Return 1
            End If
        End Get
    End Property
    Public Property RecordCount As Integer
        Get
            Return m_RecordCount
        End Get
        Private Set(value As Integer)
            m_RecordCount = value
            RaiseEvent PageCountChanged(PageCount)
        End Set
    End Property
    Public Property PageSize As Integer
        Get
            Return m_PageSize
        End Get
        Set(value As Integer)
            If value > 0 Then
                m_PageSize = value
                ClearCache()
                If m_PageNumber > PageCount Then m_PageNumber = PageCount
                RaiseEvent PageCountChanged(PageCount)
            Else
                Throw New ArgumentOutOfRangeException("PageSize", "PageSize must be greater than zero.")
            End If
        End Set
    End Property
    Public Property PageCacheDelta As Integer
        Get
            Return m_PageCacheDelta
        End Get
        Set(value As Integer)
            m_PageCacheDelta = value
        End Set
    End Property
    Public Property Page As System.Collections.IEnumerable
        Get
            Return m_Page
        End Get
        Private Set(value As System.Collections.IEnumerable)
            m_Page = value
        End Set
    End Property
    Public ReadOnly Property AutoToolTipDictionary As Dictionary(Of Integer, String)
        Get
            Return PagePreviews
        End Get
    End Property

#End Region

#Region " Internal Declarations "

    Private m_Page As System.Collections.IEnumerable = Nothing
    Private m_PageNumber As Integer = 1
    Private m_PageSize As Integer = DefaultPageSize
    Private m_RecordCount As Integer = 0
    Private m_PageCacheDelta As Integer = DefaultPageCacheDelta
    Private m_SortDescriptions As New List(Of SortDescription)
    ''' <summary>
    ''' Guards CachedPages, which the background prefetch task writes while the caller's thread
    ''' reads it.
    ''' </summary>
    Private ReadOnly m_CacheLock As New Object

#Region " Constructors "

    ''' <summary>
    ''' For subclasses that supply their own fetch delegates and override the Invoke methods.
    ''' </summary>
    Protected Sub New()
    End Sub
    Public Sub New(getPageFunction As GetPageDelegate, getRecordCountFunction As GetRecordCountDelegate)
        GetPage = getPageFunction
        GetRecordCount = getRecordCountFunction
    End Sub
    Public Sub New(getPageFunction As GetPageDelegate, getRecordCountFunction As GetRecordCountDelegate, getPreviewsFunction As GetPreviewsDelegate)
        Me.New(getPageFunction, getRecordCountFunction)
        GetPreviews = getPreviewsFunction
    End Sub
#End Region

#Region " Fetch Delegate Properties "

    Private Property GetPage As GetPageDelegate
    Private Property GetRecordCount As GetRecordCountDelegate
    'OPTIONAL
    Private Property GetPreviews As GetPreviewsDelegate

#End Region
    Protected Property CachedPages As New Dictionary(Of Integer, System.Collections.IEnumerable)
    Protected Property PagePreviews As New Dictionary(Of Integer, String)
    Protected Property SortDescriptions As New List(Of SortDescription)
    Protected ReadOnly Property RecordOffset As Integer
        Get
            ' Zero-based index of the first record on the current page; page 3 at 20 per page
            ' starts at 40.
            Return (Me.PageNumber - 1) * Me.PageSize
        End Get
    End Property
    Protected ReadOnly Property RecordOffset(ByVal pageNumber As Integer) As Integer
        Get
            Return (pageNumber - 1) * Me.PageSize
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Drops cached pages and previews so the next fetch goes back to the delegates.
    ''' </summary>
    Public Function RefreshAllData() As System.Collections.IEnumerable
        ClearCache()
        Return UpdatePage()
    End Function
    Public Function UpdatePage() As System.Collections.IEnumerable
        RaiseEvent PrePageUpdate()
        ' If the count has changed, cached pages may now hold shifted records. The page number is
        ' then clamped, for example from page 5 down to page 3 when the count falls to 45 at 20
        ' per page.
        Dim newRecordCount = FetchRecordCount()
        If (newRecordCount <> RecordCount) Then
            ClearCache() ' Record count may have changed, invalidate cache
            RecordCount = newRecordCount
            If (PageNumber > PageCount) Then
                m_PageNumber = PageCount
                RaiseEvent PageNumberChanged(PageNumber)
            End If
        End If
        ' With no records, no page delegate call is made and Page becomes Nothing.
        If (RecordCount > 0) Then
            Page = FetchPage()
        Else
            Page = Nothing
        End If
        ' Prefetch runs only when there are other pages to load. Previews are retried on each
        ' update while the dictionary is empty, including after a rejected result.
        If (PageCount > 1) Then
            StartAsynchronousTasks(New Action() {AddressOf FetchCacheDelta})
            If ShowPreviews And PagePreviews.Count = 0 Then
                FetchPreviews()
                RaisePreviewChangedEvent()
            End If
        End If
        RaiseEvent PageUpdated(Page)
        Return Page
    End Function
    Public Sub RaisePreviewChangedEvent()
        RaiseEvent PagePreviewsChanged(PagePreviews)
    End Sub
    Public Sub AddSort(field As String, sortDirection As System.ComponentModel.ListSortDirection)
        If String.IsNullOrWhiteSpace(field) Then Throw New ArgumentNullException("field", "Sort field cannot be null or white space.")
        ' Each field may appear only once in the sort list.
        If SortDescriptions.Where(Function(_SD) _SD.FieldName = field).Count > 0 Then Throw New ArgumentException("SortDescriptions already contains an entry for field " & field, "field")
        SortDescriptions.Add(New Tormevo.Model.SortDescription(field, sortDirection))
        ' Cached pages and previews reflect the old ordering. No new page is fetched here.
        ClearCache()
    End Sub
    Public Sub ClearSort()
        SortDescriptions.Clear()
        ClearCache()
    End Sub
    Private Function FetchRecordCount() As Integer
        Return GetRecordCountInvoke()
    End Function
    Private Function FetchPage() As System.Collections.IEnumerable
        ' The cache is checked under the lock, but the delegate call happens outside it, so a slow
        ' fetch does not block the background task.
        SyncLock m_CacheLock
            If CachedPages.ContainsKey(PageNumber) Then Return CachedPages(PageNumber)
        End SyncLock
        Dim fetchedPage As System.Collections.IEnumerable = GetPageInvoke(PageNumber)
        If fetchedPage IsNot Nothing Then
            SyncLock m_CacheLock
                ' The background task may have stored this page while the delegate ran, so the key
                ' is checked again before adding. A Nothing result is never cached.
                If Not CachedPages.ContainsKey(PageNumber) Then
                    CachedPages.Add(PageNumber, fetchedPage)
                Else
                    CachedPages(PageNumber) = fetchedPage
                End If
            End SyncLock
        End If
        Return fetchedPage
    End Function
    Private Function FetchPreviews() As IDictionary(Of Integer, String)
        Dim previews As IDictionary(Of Integer, String) = New Dictionary(Of Integer, String)
        ' Previews are requested only when at least one sort is set.
        If SortDescriptions IsNot Nothing AndAlso SortDescriptions.Count > 0 Then
            previews = GetPreviewsInvoke()
        End If
        ' A result is accepted only with exactly one entry per page, for example 3 entries for 45
        ' records at 20 per page. Anything else leaves the dictionary empty. DirectCast throws if
        ' the delegate returns an IDictionary that is not a Dictionary.
        If previews IsNot Nothing AndAlso previews.Count = PageCount Then
            PagePreviews = DirectCast(previews, Dictionary(Of Integer, String))
        Else
            PagePreviews.Clear()
        End If
        Return PagePreviews
    End Function
    Protected Overridable Function GetPageInvoke(pageNumber As Integer) As System.Collections.IEnumerable
        ' Both constructors of this class store GetPage; a subclass built with the protected
        ' constructor must override this method.
        If GetPage IsNot Nothing Then Return GetPage.Invoke(RecordOffset(pageNumber), PageSize, SortDescriptions)
        Return Nothing
    End Function
    Protected Overridable Function GetRecordCountInvoke() As Integer
        If GetRecordCount IsNot Nothing Then Return GetRecordCount.Invoke
        Return 0
    End Function
    Protected Overridable Function GetPreviewsInvoke() As IDictionary(Of Integer, String)
        If GetPreviews IsNot Nothing Then Return GetPreviews.Invoke(PageSize, RecordCount, SortDescriptions)
        Return Nothing
    End Function
    Private Sub FetchCacheDelta()
        ' Every cached page is dropped first, including the current page that FetchPage just
        ' stored.
        SyncLock m_CacheLock
            CachedPages.Clear()
        End SyncLock
        If PageCacheDelta <= 0 Then Exit Sub
        ' The window is clipped to valid pages. With page 1, a delta of 1 and 3 pages, the start
        ' is 1 and the end is 2, so only page 2 is fetched.
        Dim startPage = Math.Max(PageNumber - PageCacheDelta, 1)
        Dim endPage = Math.Min(PageNumber + PageCacheDelta, PageCount)
        For i = startPage To endPage
            If i <> PageNumber Then
                If Not IsPageCached(i) Then
                    Try
                        Dim neighbour As System.Collections.IEnumerable = GetPageInvoke(i)
                        If neighbour IsNot Nothing Then
                            SyncLock m_CacheLock
                                CachedPages(i) = neighbour
                            End SyncLock
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next
    End Sub
    Private Function IsPageCached(pageNumber As Integer) As Boolean
        SyncLock m_CacheLock
            Return CachedPages.ContainsKey(pageNumber)
        End SyncLock
    End Function
    ''' <summary>
    ''' Previews are cleared outside the lock; only CachedPages is shared with the prefetch task.
    ''' </summary>
    Protected Overridable Sub ClearCache()
        SyncLock m_CacheLock
            CachedPages.Clear()
        End SyncLock
        PagePreviews.Clear()
    End Sub
    Public Sub ResetPageNumber()
        ' No event is raised and no page is fetched; the caller must follow with UpdatePage.
        m_PageNumber = 1
    End Sub

End Class

Public Class PagingFilteredDataGridController(Of T)
    Inherits PagingDataGridController

    ''' <summary>
    ''' Same shapes as the base delegates, with the current filter passed as the last argument.
    ''' </summary>
    Public Delegate Function GetPageDelegate(Of D)(startRecord As Integer, recordCount As Integer, sortFields As List(Of SortDescription), filter As D) As System.Collections.IEnumerable
    Public Delegate Function GetPreviewsDelegate(Of D)(pageSize As Integer, recordCount As Integer, sortFields As List(Of SortDescription), filter As D) As IDictionary(Of Integer, String)
    Public Delegate Function GetRecordCountDelegate(Of D)(filter As D) As Integer

    Public Sub New(getPageFunction As GetPageDelegate(Of T), getRecordCountFunction As GetRecordCountDelegate(Of T))
        ' These assign this class's own private properties, not the base ones, so the base
        ' delegates stay Nothing and every fetch goes through the overrides below.
        GetPage = getPageFunction
        GetRecordCount = getRecordCountFunction
    End Sub
    Public Sub New(getPageFunction As GetPageDelegate(Of T), getRecordCountFunction As GetRecordCountDelegate(Of T), getPreviewsFunction As GetPreviewsDelegate(Of T))
        Me.New(getPageFunction, getRecordCountFunction)
        GetPreviews = getPreviewsFunction
    End Sub

    Private Property GetPage As GetPageDelegate(Of T)
    Private Property GetRecordCount As GetRecordCountDelegate(Of T)
    Private Property GetPreviews As GetPreviewsDelegate(Of T)

    Private m_Filter As T
    Public Property Filter As T
        Get
            Return m_Filter
        End Get
        Set(value As T)
            m_Filter = value
            Me.ClearCache()
        End Set
    End Property

    Protected Overrides Function GetPageInvoke(pageNumber As Integer) As System.Collections.IEnumerable
        If GetPage IsNot Nothing Then Return GetPage.Invoke(MyBase.RecordOffset(pageNumber), PageSize, SortDescriptions, Filter)
        Return Nothing
    End Function
    Protected Overrides Function GetRecordCountInvoke() As Integer
        ' The record count depends on the filter, so each UpdatePage compares counts for the
        ' current filter.
        If GetRecordCount IsNot Nothing Then Return GetRecordCount.Invoke(Filter)
        Return 0
    End Function
    Protected Overrides Function GetPreviewsInvoke() As IDictionary(Of Integer, String)
        If GetPreviews IsNot Nothing Then Return GetPreviews.Invoke(PageSize, RecordCount, SortDescriptions, Filter)
        Return Nothing
    End Function

End Class
