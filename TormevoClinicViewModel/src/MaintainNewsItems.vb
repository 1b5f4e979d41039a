' Lists the news items for the user's location for maintenance, with add, edit and delete. Add and
' edit open a ModifyNewsItem popup that shares this page's message box view-model. When the popup
' raises ModifyScreenClosed, it is hidden and the list reloads. Delete asks for confirmation
' first, keeps the chosen item in a field until the reply arrives, and reloads after deleting.
Option Explicit On
Imports Tormevo.Model
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model.Lookup
Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
'''  Maintain News Items
''' </summary>
''' 

Public Class MaintainNewsItems
    Inherits ViewModelBase

#Region "Private Variable Public Properties"

    ''' <summary>
    ''' Set by OnDelete and read by DeleteConfirmation; it holds the item between the prompt and the
    ''' reply.
    ''' </summary>
    Private m_NewsItemtobedeleted As News

    Private m_NewsList As ObservableCollection(Of NewsItem)
    Public Property NewsList As ObservableCollection(Of NewsItem)
        Get
            Return m_NewsList
        End Get
        Set(ByVal value As ObservableCollection(Of NewsItem))
            m_NewsList = value
            RaisePropertyChanged("NewsList")
        End Set
    End Property

    Private m_ModifyNewsItemVM As ModifyNewsItem
    Public Property ModifyNewsItemVM As ModifyNewsItem
        Get
            Return m_ModifyNewsItemVM
        End Get
        Set(ByVal value As ModifyNewsItem)
            m_ModifyNewsItemVM = value
            RaisePropertyChanged("ModifyNewsItemVM")
        End Set
    End Property

#End Region

#Region "Private Instance Methods"

    Private m_MessageboxVM As MessageBoxVM
    ''' <summary>
    ''' Reruns on every reload, so each time it builds a new message box view-model and a new list.
    ''' </summary>
    Private Sub Initialize()

        m_MessageboxVM = New MessageBoxVM
        Me.MessageBoxVM = m_MessageboxVM

        Dim _NewsItemList As New List(Of News)
        ' Only the ID of the current level is passed and the others are zero; for example, a Local
        ' user passes (0, local agency ID, 0).
        Select Case AppUser.LocationContext
            Case LocationContext.State
                _NewsItemList = News.GetAllNews(AppUser.SelectedStateAgency.ID, 0, 0)
            Case LocationContext.Local
                _NewsItemList = News.GetAllNews(0, AppUser.SelectedLocalAgency.ID, 0)
            Case LocationContext.Local_Office
                _NewsItemList = News.GetAllNews(0, 0, AppUser.SelectedClinicLocation.ID)
        End Select

        NewsList = New ObservableCollection(Of NewsItem)
        For Each _NewsItem In _NewsItemList
            Me.NewsList.Add(New NewsItem(_NewsItem))
        Next
        RaisePropertyChanged("NewsList")
        AppPermissionCode = 60033
        HelpLink = Help.Maintain_News_Items

    End Sub

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        Initialize()

    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' Add, edit and delete are disabled on read-only pages, while cancel is always available.
    ''' </summary>
    Public ReadOnly Property EditCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEdit, Function(param) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property DeleteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDelete, Function(value) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property AddNewCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddNew, Function(value) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal value As Object)
        ' Leaves the page by publishing NavigationManagerNavigateBackEvent with no payload.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Opens an empty ModifyNewsItem, and the handler added here reloads the list when that popup
    ''' closes.
    ''' </summary>
    Private Sub OnAddNew(ByVal value As Object)
        ModifyNewsItemVM = New ModifyNewsItem()
        ModifyNewsItemVM.MessageBoxVM = m_MessageboxVM
        AddHandler ModifyNewsItemVM.ModifyScreenClosed, AddressOf OnNewsItemsUpdate
        ModifyNewsItemVM.ShowPopup = True
        RaisePropertyChanged("ModifyNewsItemVM")

    End Sub

    Private Sub OnDelete(ByVal Value As Object)
        Dim _News = DirectCast(Value, NewsItem)
        ' Stores the underlying News so the confirmation callback knows which record to delete.
        m_NewsItemtobedeleted = _News.News
        ShowMessageBox(StringTable.Operations.News.InformationalMessages.DoyouwanttoDeleteNewsItem,
                       "Delete News Confirmation",
                       MessageBoxButton.YesNo, MessageBoxImage.Information,
                       AddressOf DeleteConfirmation, False)
    End Sub

    Private Sub DeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' Only Yes acts, and deleting by ID is followed by a full reload so the list matches the
        ' stored data. No does nothing.
        Select Case e.Result
            Case MessageBoxResult.Yes 'Delete Item
                'Delete From DB
                News.DeleteNewsbyId(m_NewsItemtobedeleted.ID)
                'Update List
                Initialize()
                PostStatusMessage(StringTable.Operations.News.InformationalMessages.NewsDeleteConfirmation)
        End Select
    End Sub

    ''' <summary>
    ''' Called through ModifyScreenClosed from either popup, and the reload picks up any saved
    ''' changes.
    ''' </summary>
    Private Sub OnNewsItemsUpdate()
        'Reset popup to be closed
        ModifyNewsItemVM.ShowPopup = False
        'Update List
        Initialize()
    End Sub

    Private Sub OnEdit(ByVal value As Object)
        Dim _Newsitem = DirectCast(value, NewsItem)
        ' Edit works like add but loads the existing record by its ID.
        ModifyNewsItemVM = New ModifyNewsItem(_Newsitem.News.ID)
        ModifyNewsItemVM.MessageBoxVM = Me.m_MessageboxVM
        AddHandler ModifyNewsItemVM.ModifyScreenClosed, AddressOf OnNewsItemsUpdate
        ModifyNewsItemVM.ShowPopup = True
        RaisePropertyChanged("ModifyNewsItemVM")

    End Sub

#End Region

End Class
