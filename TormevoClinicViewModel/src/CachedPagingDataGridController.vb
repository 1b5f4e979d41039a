Imports Tormevo.Model

''' <summary>
''' Provides grid paging and sorting for 
''' </summary>
''' <remarks></remarks>
Public Class CachedPagingDataGridController
    Inherits ViewModelBase

#Region "Delegates and Events"
    Public Delegate Sub PageCountChangedEventHandler(pageCount As Integer)
    Public Delegate Sub PageNumberChangedEventHandler(pageNumber As Integer)
    Public Delegate Sub PageUpdatedEventHandler(page As System.Collections.IEnumerable)
    ''' <summary>
    ''' startRecord is a zero-based offset taken from RecordOffset, and recordCount is PageSize.
    ''' </summary>
    Public Delegate Function GetPageDelegate(startRecord As Integer, recordCount As Integer, sortFields As List(Of SortDescription)) As System.Collections.IEnumerable

    ''' <summary>
    ''' Raised only when a valid page number is set, and before the number changes.
    ''' </summary>
    Public Event PrePageUpdate As PrePageUpdateEventHandler
    Public Delegate Sub PrePageUpdateEventHandler()
    Public Event PageUpdated As PageUpdatedEventHandler
    Public Event PageNumberChanged As PageNumberChangedEventHandler
    Public Event PageCountChanged As PageCountChangedEventHandler
#End Region

#Region " Variables "
    Protected Const DefaultPageSize As Integer = 20
    Private m_Page As System.Collections.IEnumerable = Nothing
    Private m_PageNumber As Integer = 1
    Private m_PageSize As Integer = DefaultPageSize
    Private m_RecordCount As Integer = 0
    Private m_IsSorting As Boolean = False
#End Region

#Region " Constructors "

    ''' <summary>
    ''' Default constructor. Use this constructor when the GetPage Method will be overridden. 
    ''' </summary>
    Protected Sub New()
        ' Both collections are created here and the Public constructor chains to this one.
        ' CachedPages can still be replaced through its public setter.
        Me.CachedPages = New Dictionary(Of Integer, System.Collections.IEnumerable)
        Me.SortDescriptions = New List(Of SortDescription)
    End Sub

    ''' <summary>
    ''' When this constructor is used, the GetPage method doesn't have to be overridden.
    ''' </summary>
    ''' <param name="getPageFunction">A method that returns a System.Collections.IEnumerable for display in the UI.</param>
    ''' <remarks></remarks>
    Public Sub New(getPageFunction As GetPageDelegate)
        Me.New()
        Me.GetPage = getPageFunction
    End Sub

    ''' <summary>
    ''' Method used to pass the
    ''' </summary>
    ''' <remarks></remarks>
    Private Property GetPage As GetPageDelegate

    ''' <summary>
    ''' PageCount is the number of entries in this dictionary. Nothing in this class adds
    ''' entries; only ClearCache removes them, so whoever fills it decides how many pages exist.
    ''' </summary>
    Public Property CachedPages As Dictionary(Of Integer, System.Collections.IEnumerable)

    Protected Property SortDescriptions As List(Of SortDescription)

#End Region

#Region "Properties"

    ''' <summary>
    ''' Get Page Index given a Record Number
    ''' </summary>
    Default Protected ReadOnly Property RecordOffset(pageNumber As Integer) As Integer
        Get
            ' Page 1 gives offset 0. With PageSize 20, page 3 gives offset 40.
            Return ((pageNumber - 1)) * Me.PageSize
        End Get
    End Property

    ''' <summary>
    ''' Set the current page being displayed by the PagingDataGridController's
    ''' Would normally be bound to the PagingNavigator.PageNumber Control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PageNumber() As Integer
        Get
            Return m_PageNumber
        End Get
        Set(ByVal value As Integer)
            ' Values above PageCount are clamped. With an empty cache the value becomes 0,
            ' fails the next test, and no events are raised.
            If value > Me.PageCount Then value = Me.PageCount
            ' There is no equality check, so setting the current number again reloads the page
            ' and raises the events again.
            If value <= Me.PageCount And value > 0 Then
                RaiseEvent PrePageUpdate()
                m_PageNumber = value
                Me.UpdatePage()
                RaiseEvent PageNumberChanged(Me.PageNumber)
            Else
                ' While sorting, the current page is reloaded even though the requested number
                ' was rejected.
                If Me.IsSorting Then Me.UpdatePage()
            End If
        End Set
    End Property

    Public ReadOnly Property PageCount() As Integer
        Get
            ' When CachedPages is Nothing the getter falls through and returns 0.
            If Me.CachedPages IsNot Nothing Then
                Return Me.CachedPages.Count
            End If
        End Get
    End Property

    Public Property RecordCount() As Integer
        Get
            Return m_RecordCount
        End Get
        Private Set(ByVal value As Integer)
            m_RecordCount = value
            RaiseEvent PageCountChanged(Me.PageCount)
        End Set
    End Property

    Public Property PageSize() As Integer
        Get
            Return m_PageSize
        End Get
        Set(ByVal value As Integer)
            ' Zero or negative sizes throw. Pages already cached are kept, and the current
            ' page is not reloaded.
            If value > 0 Then
                m_PageSize = value
                RaiseEvent PageCountChanged(Me.PageCount)
            Else
                Throw New ArgumentOutOfRangeException("PageSize", "PageSize must be greater than zero.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bindable property used to pass IEnumerable of objects to BindingSource control. Will be automatically
    ''' updated by the PagingNavigator control when sorting and/or paging.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Page() As System.Collections.IEnumerable
        Get
            Return m_Page
        End Get
        Private Set(ByVal value As System.Collections.IEnumerable)
            m_Page = value
            ' The binding to Page refreshes only through this notification.
            Me.RaisePropertyChanged("Page")
        End Set
    End Property

    Public Property IsSorting() As Boolean
        Get
            Return m_IsSorting
        End Get
        Set(ByVal value As Boolean)
            m_IsSorting = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the specified page from the CachedPages Dictionary, or Nothing if that page isn't cached.
    ''' </summary>
    ''' <param name="pageNumber">Page Number to return</param>
    ''' <returns>IEnumerable</returns>
    ''' <remarks></remarks>
    Public Function GetPageByPageNumber(pageNumber As Integer) As System.Collections.IEnumerable
        ' Checking ContainsKey first avoids KeyNotFoundException. Keys are page numbers.
        If Me.CachedPages.ContainsKey(pageNumber) Then
            Return Me.CachedPages(pageNumber)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Updates the Page Property with the page for the current page number.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function UpdatePage() As System.Collections.IEnumerable
        ' The fetched page is not added to CachedPages.
        Page = GetPageInvoke(Me.PageNumber)
        RaiseEvent PageCountChanged(Me.CachedPages.Count)
        Return Page
    End Function

    ''' <summary>
    ''' Gets the requested page through the GetPage method.
    ''' </summary>
    ''' <param name="pageNumber"></param>
    ''' <remarks></remarks>
    Protected Overridable Function GetPageInvoke(pageNumber As Integer) As System.Collections.IEnumerable
        ' Without a delegate, Page becomes Nothing.
        If Me.GetPage IsNot Nothing Then
            Return Me.GetPage(Me.RecordOffset(pageNumber), Me.PageSize, Me.SortDescriptions)
        End If
        Return Nothing
    End Function

#End Region

#Region " Sort Methods "

    Public Sub AddSort(field As String, sortDirection As System.ComponentModel.ListSortDirection)

        If String.IsNullOrWhiteSpace(field) Then
            Throw New ArgumentNullException("field", "Sort field cannot be null or white space.")
        ElseIf SortDescriptions.Where(Function(_SD) _SD.FieldName = field).Count > 0 Then
            Throw New ArgumentException("SortDescriptions already contains an entry for field " & field, "field")
        Else
            ' Entries are kept in the order they are added and passed to GetPage as they are.
            SortDescriptions.Add(New SortDescription(field, sortDirection))
        End If
    End Sub

    ''' <summary>
    ''' Does not clear the cache or reload the page; the caller has to do that.
    ''' </summary>
    Public Sub ClearSort()
        SortDescriptions.Clear()
    End Sub

    Public Sub ClearCache()
        CachedPages.Clear()
    End Sub

#End Region

    Public Sub ResetPageNumber()
        ' This goes through the setter, so with an empty cache nothing is reloaded and no
        ' event is raised.
        Me.PageNumber = 1
    End Sub

#Region "Support Class"

    ''' <summary>
    ''' Support class for use where initial query includes some filter criteria. Forces cache clear.
    ''' </summary>
    ''' <typeparam name="T">Filter class. Must be Serializable for proxy service.</typeparam>
    ''' <remarks></remarks>
    Public Class CachedPagingFilteredDataGridController(Of T)
        Inherits CachedPagingDataGridController

        ''' <summary>
        ''' This implicitly calls the base Protected constructor, so both collections exist. It
        ''' sets only this class's GetPage, which hides the base one.
        ''' </summary>
        Public Sub New(getPageFunction As GetPageDelegate(Of T))
            Me.GetPage = getPageFunction
        End Sub

        ''' <summary>
        ''' Method used to pass the
        ''' </summary>
        ''' <remarks></remarks>
        Public Delegate Function GetPageDelegate(Of D)(startRecord As Integer, recordCount As Integer, sortFields As List(Of SortDescription), filter As D) As System.Collections.IEnumerable
        ''' <summary>
        ''' Only GetPageInvoke below uses this property. The base GetPage stays Nothing.
        ''' </summary>
        Private Property GetPage As GetPageDelegate(Of T)

        Private m_Filter As T

        Public Property Filter As T
            Get
                Return Me.m_Filter
            End Get
            Set(ByVal value As T)
                Me.m_Filter = value
                ' Clearing the cache makes PageCount 0. The page is not refetched until
                ' UpdatePage or a page change.
                Me.ClearCache()
            End Set
        End Property

        Protected Overrides Function GetPageInvoke(pageNumber As Integer) As System.Collections.IEnumerable
            If Me.GetPage IsNot Nothing Then
                ' The current filter is passed on every fetch, including when it is Nothing or
                ' the default of T.
                Return Me.GetPage(Me.RecordOffset(pageNumber), Me.PageSize, Me.SortDescriptions, Me.Filter)
            End If
            Return Nothing
        End Function
    End Class

#End Region

End Class
