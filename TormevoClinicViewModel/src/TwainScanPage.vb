''' <summary>
''' Holds the local file path, thumbnail path and enabled flag for a scan page. Each setter raises a
''' change notification only when the value actually changes, so bindings are not refreshed by
''' repeated equal assignments. The class has no commands, methods or constructor of its own, so
''' callers set all three values.
''' </summary>
Public Class TwainScanPage
  Inherits ViewModelBase


#Region " Fields "

  Private m_LocalFileLocation As String
  Private m_LocalThumbnailLocation As String
  Private m_IsEnabled As Boolean
#End Region

#Region " Properties "


  Public Property LocalFileLocation As String
    Get
      Return m_LocalFileLocation
    End Get
    Set(value As String)
      If Not Equals(m_LocalFileLocation, value) Then
        m_LocalFileLocation = value
        RaisePropertyChanged("LocalFileLocation")
      End If
    End Set
  End Property

  Public Property LocalThumbnailLocation As String
    Get
      Return m_LocalThumbnailLocation
    End Get
    Set(value As String)
      If Not Equals(m_LocalThumbnailLocation, value) Then
        m_LocalThumbnailLocation = value
        RaisePropertyChanged("LocalThumbnailLocation")
      End If
    End Set
  End Property

  Public Property IsEnabled As Boolean
    Get
      Return m_IsEnabled
    End Get
    Set(value As Boolean)
      If Not m_IsEnabled = value Then
        m_IsEnabled = value
        RaisePropertyChanged("IsEnabled")
      End If
    End Set
  End Property

#End Region

#Region " Commands "

#End Region

#Region " Methods "
#End Region

#Region " Constructors "


#End Region

#Region " Control Event Handlers "
#End Region

#Region " DB "
#End Region

End Class
