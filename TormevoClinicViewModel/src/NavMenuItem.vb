''' <summary>
''' Represents a Navigation menu item. A wrapper around a NavPage object (model).
''' </summary>
Public Class NavMenuItem
  Inherits NotifyPropertyChangedBase

#Region "Constructor"
#End Region

#Region "Variables"

  ''' <summary>
  ''' Values read from NavPage are cached here on first use.
  ''' </summary>
  Private m_NavPage As Model.NavPage
  Private m_View As String
  Private m_LinkText As String
  Private m_LinkTextWithAccessKey As String
  Private m_IsRoot As Boolean?
  Private m_Icon As String
  Private m_IsExpanded As Boolean
  Private m_IsSelected As Boolean
  Private m_IsEnabled As Boolean = True

#End Region

#Region "Properties"

  ''' <summary>
  ''' Gets or sets the NavPage object.
  ''' </summary>
  Public Property NavPage As Model.NavPage
    Get
      Return m_NavPage
    End Get
    Set(value As Model.NavPage)
      m_NavPage = value
      ' Copies the page icon without raising PropertyChanged for Icon. The Icon setter can later
      ' override it.
      m_Icon = NavPage?.Icon
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the Child NavMenuItem objects.
  ''' </summary>
  Public Property Children As IList(Of NavMenuItem)

  ''' <summary>
  ''' Gets or sets the Parent NavMenuItem object.
  ''' </summary>
  Public Property Parent As NavMenuItem

  ''' <summary>
  ''' Gets or sets the page View.
  ''' </summary>
  Public ReadOnly Property View As String
    Get
      ' Cached on first read. Replacing NavPage afterwards does not refresh View, LinkText,
      ' LinkTextWithAccessKey or IsRoot once they hold a value. While NavPage is Nothing, the
      ' result stays Nothing and is read again next time.
      If (m_View Is Nothing) Then
        m_View = NavPage?.View
      End If
      Return m_View
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets the LinkText.
  ''' </summary>
  Public ReadOnly Property LinkText As String
    Get
      If (m_LinkText Is Nothing) Then
        m_LinkText = NavPage?.LinkText
      End If
      Return m_LinkText
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets the LinkText with the AccessKey specified.
  ''' </summary>
  Public ReadOnly Property LinkTextWithAccessKey As String
    Get
      If (m_LinkTextWithAccessKey Is Nothing) Then
        m_LinkTextWithAccessKey = NavPage?.LinkTextWithAccessKey
      End If
      Return m_LinkTextWithAccessKey
    End Get
  End Property

  ''' <summary>
  ''' Indicates whether the Page is the root-level in the hierarchy.
  ''' </summary>
  Public ReadOnly Property IsRoot As Boolean?
    Get
      If Not m_IsRoot.HasValue Then
        ' With no NavPage this caches False, not Nothing, so it is not recomputed later.
        m_IsRoot = (NavPage IsNot Nothing AndAlso Not NavPage.ParentID.HasValue)
      End If
      Return m_IsRoot
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets the Icon.
  ''' </summary>
  Public Property Icon As String
    Get
      Return m_Icon
    End Get
    Set(value As String)
      m_Icon = value
      RaisePropertyChanged("Icon")
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the IsExpanded.
  ''' </summary>
  Public Property IsExpanded As Boolean
    Get
      Return m_IsExpanded
    End Get
    Set(value As Boolean)
      m_IsExpanded = value
      RaisePropertyChanged("IsExpanded")
      ' Expanding, or even collapsing, a node opens every closed ancestor, walking up the Parent
      ' chain.
      If (Parent IsNot Nothing) AndAlso Not Parent.IsExpanded Then
        Parent.IsExpanded = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the IsSelected.
  ''' </summary>
  Public Property IsSelected As Boolean
    Get
      Return m_IsSelected
    End Get
    Set(value As Boolean)
      m_IsSelected = value
      ' Selecting opens the parent chain and expands the item itself when it has children.
      ' Deselecting changes no expansion.
      If m_IsSelected Then
        If (Parent IsNot Nothing) AndAlso Not Parent.IsExpanded Then
          Parent.IsExpanded = True
        End If
        If (Children IsNot Nothing) AndAlso (Children.Count > 0) Then
          IsExpanded = True
        End If
      End If
      RaisePropertyChanged("IsSelected")
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the IsEnabled.
  ''' </summary>
  Public Property IsEnabled As Boolean
    Get
      Return m_IsEnabled
    End Get
    Set(value As Boolean)
      m_IsEnabled = value
      RaisePropertyChanged("IsEnabled")
    End Set
  End Property

#End Region

End Class
