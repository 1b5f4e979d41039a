' Shows the unexpired news for the user's location as a list plus a detail view of one selected
' item. Initialize loads the list by location level, and each constructor then picks the item to
' show. The SelectedNewsItem setter raises change notifications for all the detail properties,
' which read through to that item. A link command lets the view switch the selected item.
Option Explicit On
Imports Tormevo.Model
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model.Lookup

''' <summary>
'''  Display the unexpired News items for the user's location
''' </summary>
''' 

Public Class DisplayNewsItem
    Inherits ViewModelBase

#Region "Private Variable Public Properties"

    Private m_ShowPopup As Boolean
    Public Property ShowNewsPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowNewsPopup")
        End Set
    End Property

    Private m_NewsItems As ObservableCollection(Of NewsItem)
    Public Property NewsItems As ObservableCollection(Of NewsItem)
        Get
            Return m_NewsItems
        End Get
        Set(ByVal value As ObservableCollection(Of NewsItem))
            m_NewsItems = value
            RaisePropertyChanged("NewsItems")
        End Set
    End Property

    ''' <summary>
    ''' Returns False, the Boolean default, when nothing is selected. IsExternalLink below behaves
    ''' the same way.
    ''' </summary>
    Public ReadOnly Property IsHighPriority As Boolean
        Get
            If Not SelectedNewsItem Is Nothing Then
                Return SelectedNewsItem.IsHighPriority
            Else
            End If
        End Get
    End Property

    Public ReadOnly Property NewsTitle As String
        Get
            If Not SelectedNewsItem Is Nothing Then
                Return SelectedNewsItem.Title
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property ArticleDate As String
        Get
            If Not SelectedNewsItem Is Nothing Then
                ' Formatted with the current culture's long date pattern.
                Return SelectedNewsItem.EffectiveDate.ToLongDateString
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property NewsArticle As String
        Get
            If Not SelectedNewsItem Is Nothing Then
                Return SelectedNewsItem.NewsArticle
            Else
                Return Nothing
            End If
        End Get
        Set(value As String)
        End Set
    End Property
    Public ReadOnly Property IsExternalLink As Boolean
        Get
            If Not SelectedNewsItem Is Nothing Then
                Return SelectedNewsItem.IsExternalLink
            Else
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedLinkCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSelectedLink)
        End Get
    End Property

    Private m_SelectedNewsItem As NewsItem
    Public Property SelectedNewsItem As NewsItem
        Get
            Return m_SelectedNewsItem
        End Get
        Set(value As NewsItem)
            m_SelectedNewsItem = value
            ' The detail properties hold no state of their own, so each must be named here for the
            ' view to refresh when the selection changes.
            RaisePropertyChanged("SelectedNewsItem", "NewsArticle", "NewsTitle", "IsExternalLink", "IsHighPriority", "ArticleDate")
        End Set
    End Property

#End Region

#Region "Private Instance Methods"

    ''' <summary>
    ''' The command parameter must be a NewsItem. DirectCast throws on any other type, and Nothing
    ''' clears the selection.
    ''' </summary>
    Private Sub OnSelectedLink(ByVal value As Object)
        Dim _selectNewsItem = DirectCast(value, NewsItem)
        SelectedNewsItem = _selectNewsItem
    End Sub

    Private Sub Initialize()

        Dim _NewsItemList As New List(Of News)
        ' Each deeper level adds its own ID and leaves zeros for the rest. Other contexts yield an
        ' empty list.
        Select Case AppUser.LocationContext
            Case LocationContext.State
                _NewsItemList = News.GetAllUnexpiredNews(AppUser.SelectedStateAgency.ID, 0, 0)
            Case LocationContext.Local
                _NewsItemList = News.GetAllUnexpiredNews(AppUser.SelectedStateAgency.ID, AppUser.SelectedLocalAgency.ID, 0)
            Case LocationContext.Local_Office
                _NewsItemList = News.GetAllUnexpiredNews(AppUser.SelectedStateAgency.ID, AppUser.SelectedLocalAgency.ID, AppUser.SelectedClinicLocation.ID)
        End Select


        NewsItems = New ObservableCollection(Of NewsItem)
        For Each _NewsItem In _NewsItemList
            Me.NewsItems.Add(New NewsItem(_NewsItem))
        Next
        RaisePropertyChanged("NewsItems")

    End Sub

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        Initialize()
        ' Selects the first item when there is one, so the detail view starts filled.
        If NewsItems.Count > 0 Then
            Me.SelectedNewsItem = NewsItems(0)
        End If

    End Sub

    Public Sub New(ByVal news As News)
        MyBase.New()
        Initialize()
        ' Selects a fresh wrapper around the given News rather than an entry of NewsItems, so it
        ' need not match any list item by reference.
        Me.SelectedNewsItem = New NewsItem(news)

    End Sub
#End Region

End Class
