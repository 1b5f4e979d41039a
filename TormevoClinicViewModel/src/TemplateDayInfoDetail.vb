Imports System.Collections.ObjectModel

Public Class TemplateDayInfoDetail
    Inherits ViewModelBase

    Private m_Detail As String
    Private m_StatusColor As String = "Black"
    ''' <summary>
    ''' Starts empty rather than Nothing, so HasSubDetails is False until items are added.
    ''' </summary>
    Private m_SubDetails As New ObservableCollection(Of TemplateDayInfoSubDetail)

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
            ' Raises no change notice, so a view already bound keeps showing the earlier colour.
            m_StatusColor = value
        End Set
    End Property
    ''' <summary>
    ''' Guards Nothing, which the SubDetails setter accepts, and raises no change notice of its own.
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
        End Set
    End Property
End Class
