' Holds one line of text for a template day, with a colour string and a list of sub-lines, and
' raises change notices through ViewModelBase so a bound view refreshes. HasSubDetails is renewed
' both when items are added to or removed from the list and when the whole list is replaced.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

Public Class TemplateDayInfoDetail
    Inherits ViewModelBase

    Private m_Detail As String
    Private m_StatusColor As String = "Black"
    ''' <summary>
    ''' Declared WithEvents so the handler below follows whatever collection the SubDetails setter
    ''' assigns; assigning Nothing detaches it.
    ''' </summary>
    Private WithEvents m_SubDetails As New ObservableCollection(Of TemplateDayInfoSubDetail)

    Public Property Detail() As String
        Get
            Return m_Detail
        End Get
        Set(ByVal value As String)
            m_Detail = value
            RaisePropertyChanged("Detail")
        End Set
    End Property
    Public Property StatusColor() As String
        Get
            Return m_StatusColor
        End Get
        Set(ByVal value As String)
            ' Raises a change notice, so a view already bound shows the new colour.
            m_StatusColor = value
            RaisePropertyChanged("StatusColor")
        End Set
    End Property
    ''' <summary>
    ''' Guards Nothing, which the SubDetails setter accepts; its change notice is raised when SubDetails or its items change.
    ''' </summary>
    Public ReadOnly Property HasSubDetails() As Boolean
        Get
            Return SubDetails IsNot Nothing AndAlso SubDetails.Count > 0
        End Get
    End Property
    Public Property SubDetails() As ObservableCollection(Of TemplateDayInfoSubDetail)
        Get
            Return m_SubDetails
        End Get
        Set(ByVal value As ObservableCollection(Of TemplateDayInfoSubDetail))
            m_SubDetails = value
            RaisePropertyChanged("SubDetails")
            ' HasSubDetails is computed, so a swapped list must announce it too; replacing a
            ' two-item list with an empty one turns it False.
            RaisePropertyChanged("HasSubDetails")
        End Set
    End Property

    Private Sub m_SubDetails_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles m_SubDetails.CollectionChanged
        RaisePropertyChanged("HasSubDetails")
    End Sub
End Class
