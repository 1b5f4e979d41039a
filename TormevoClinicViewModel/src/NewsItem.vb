' Wraps a News model object for display. Most values pass straight through, while the title is
' shortened and the link and priority are turned into flags. Setters write directly to the wrapped
' News, which the News property also exposes. None of the setters raise change notifications.
Imports System.ComponentModel
Imports Tormevo.Model

Public Class NewsItem : Inherits ViewModelBase

    Private m_News As Tormevo.Model.News

    Public Sub New(ByVal news As Tormevo.Model.News)
        m_News = news
    End Sub

    Public ReadOnly Property News As Tormevo.Model.News
        Get
            Return m_News
        End Get
    End Property

    Public Property Title As String
        Get
            ' A 130-character title is shown as its first 100 characters plus "...", which is 103
            ' in all. A title of exactly 100 characters is shown unchanged. The setter stores the
            ' full text.
            If m_News.Title.Length > 100 Then
                Return m_News.Title.Substring(0, 100) + "..."
            Else
                Return m_News.Title
            End If
        End Get
        Set(ByVal value As String)
            m_News.Title = value
        End Set
    End Property

    Public ReadOnly Property IsExternalLink As Boolean
        Get
            If Not String.IsNullOrEmpty(m_News.ExternalLink) Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property ExternalNavigationLink As Uri
        Get
            If Not String.IsNullOrEmpty(m_News.ExternalLink) Then
                Return New Uri(m_News.ExternalLink)
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property IsHighPriority As Boolean
        Get
            ' Only a PriorityID of 1 counts as high priority. Every other value returns False.
            If m_News.PriorityID = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property ExpirationDate As Date
        Get
            Return m_News.ExpirationDate
        End Get
    End Property

    Public ReadOnly Property EffectiveDate As Date
        Get
            Return m_News.EffectiveDate
        End Get
    End Property

    Public Property NewsArticle As String
        Get
            Return m_News.NewsArticle
        End Get
        Set(ByVal value As String)
            m_News.NewsArticle = value
        End Set
    End Property

End Class
