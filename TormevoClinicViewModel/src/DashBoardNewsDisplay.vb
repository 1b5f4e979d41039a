' Loads the dashboard news for the user's current location level and exposes it as an observable
' collection of NewsItem wrappers for binding.
Option Explicit On
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports Tormevo.Model.Lookup

''' <summary>
'''  Dash Board News Display for Dashboard All location
''' </summary>
''' 

Public Class DashBoardNewsDisplay
    Inherits ViewModelBase

#Region "Private Variable Public Properties"

    Private m_NewsItemsVM As ObservableCollection(Of NewsItem)
    Public Property NewsItemsVM As ObservableCollection(Of NewsItem)
        Get
            Return m_NewsItemsVM
        End Get
        Set(ByVal value As ObservableCollection(Of NewsItem))
            m_NewsItemsVM = value
            RaisePropertyChanged("NewsItemsVM")
        End Set
    End Property


#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()

        Dim _NewsItemList As New List(Of News)
        ' State passes only the state agency ID, Local adds the local agency ID, and Local_Office
        ' adds the clinic location ID, with zeros for unused levels. Any other context leaves the
        ' list empty.
        Select Case AppUser.LocationContext
            Case LocationContext.State
                _NewsItemList = News.GetDashboardNewsList(AppUser.SelectedStateAgency.ID, 0, 0)
            Case LocationContext.Local
                _NewsItemList = News.GetDashboardNewsList(AppUser.SelectedStateAgency.ID, AppUser.SelectedLocalAgency.ID, 0)
            Case LocationContext.Local_Office
                _NewsItemList = News.GetDashboardNewsList(AppUser.SelectedStateAgency.ID, AppUser.SelectedLocalAgency.ID, AppUser.SelectedClinicLocation.ID)
        End Select

        ' Items are added after the new collection is assigned, and the ObservableCollection
        ' reports each addition to bound views.
        NewsItemsVM = New ObservableCollection(Of NewsItem)
        For Each _NewsItem In _NewsItemList
            Me.NewsItemsVM.Add(New NewsItem(_NewsItem))
        Next
    End Sub

#End Region

End Class
