''' <summary>
''' Holds a floating window's required key and optional size, and lets a caller attach a view name
''' and data context afterwards. The constructor rejects a null or empty key, and width and height
''' are -1 when not supplied. The view name and data context start unset and can only be set
''' together through SetViewNameAndDataContext. That method rejects an empty name or a null context
''' before storing either value, so a failed call leaves the earlier pair intact. Once both are
''' stored, it raises the change event with the wrapper itself, so listeners can read the new
''' values.
''' </summary>
Public Class FloatingWindowWrapper
    Inherits ViewModelBase

#Region "Events"

    Public Event FloatingWindowViewAndDataContextChangedEvent As Action(Of FloatingWindowWrapper)

#End Region

#Region "Constructor"

    Public Sub New(ByVal key As String, Optional ByVal width As Integer = -1, Optional ByVal height As Integer = -1)
        If String.IsNullOrEmpty(key) Then
            Throw New ArgumentNullException("key")
        End If

        m_Width = width
        m_Height = height
        m_Key = key
    End Sub
#End Region

#Region "Public properties"
    Private m_Key As String
    Private m_ViewName As String
    Private m_DataContext As Object
    Private m_Height As Integer
    Private m_Width As Integer

    Public ReadOnly Property Key As String
        Get
            Return m_Key
        End Get
    End Property

    Public ReadOnly Property ViewName() As String
        Get
            Return m_ViewName
        End Get
    End Property

    Public ReadOnly Property DataContext() As Object
        Get
            Return m_DataContext
        End Get
    End Property

    Public ReadOnly Property Height() As Integer
        Get
            Return m_Height
        End Get
    End Property

    Public ReadOnly Property Width() As Integer
        Get
            Return m_Width
        End Get
    End Property

#End Region

#Region "Public methods"
    Public Sub SetViewNameAndDataContext(ByVal viewName As String, ByVal dataContext As Object)
        If String.IsNullOrEmpty(viewName) Then
            Throw New ArgumentNullException("viewName")
        End If

        If dataContext Is Nothing Then
            Throw New ArgumentNullException("dataContext")
        End If

        m_ViewName = viewName
        m_DataContext = dataContext

        RaiseEvent FloatingWindowViewAndDataContextChangedEvent(Me)
    End Sub
#End Region


End Class
