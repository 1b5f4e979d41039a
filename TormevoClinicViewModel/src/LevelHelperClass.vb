' Holds one editable chart-of-accounts level row: its ID, name, code, display order and enabled
' state. Name, code and enabled raise change notices, and only the enabled setter also marks the
' page dirty.
Imports Tormevo.Model


Public Class LevelHelperClass
    Inherits ViewModelBase

    Public Property ID As Integer
    Public Property LevelName As String
        Get
            Return m_LevelName
        End Get
        Set(value As String)
            m_LevelName = value
            RaisePropertyChanged("LevelName")
        End Set
    End Property
    Public Property LevelCode As String
        Get
            Return m_LevelCode
        End Get
        Set(value As String)
            m_LevelCode = value
            RaisePropertyChanged("LevelCode")
        End Set
    End Property
    Public Property DisplayOrder As Integer
    ''' <summary>
    ''' LevelEnabledInitialValue and HasBeenEdited are plain flags set by callers; nothing here
    ''' compares or updates them.
    ''' </summary>
    Public Property LevelEnabledInitialValue As Boolean
    Public Property HasBeenEdited As Boolean
    Private m_IsLevelEnabled As Boolean
    Private m_LevelName As String
    Private m_LevelCode As String
    Public Property IsLevelEnabled As Boolean
        Get
            Return m_IsLevelEnabled
        End Get
        Set(value As Boolean)
            m_IsLevelEnabled = value
            Me.PageIsDirty = True
            RaisePropertyChanged("IsLevelEnabled")

        End Set
    End Property
    Private m_IsAddedorUpdated As Boolean
    ''' <summary>
    ''' IsAdded is stored in m_IsAddedorUpdated and raises no change notice.
    ''' </summary>
    Public Property IsAdded As Boolean
        Get
            Return m_IsAddedorUpdated
        End Get
        Set(value As Boolean)
            m_IsAddedorUpdated = value
        End Set
    End Property

End Class
