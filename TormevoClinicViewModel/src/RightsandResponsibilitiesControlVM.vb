''' <summary>
''' Holds the open and result flags, the title and the content view model for the rights and
''' responsibilities dialog. OnOpenRAR reports whether the dialog result is valid. Each property
''' setter raises change notification so bindings follow the flags.
''' </summary>
Public Class RightsandResponsibilitiesControlVM : Inherits ViewModelBase

#Region "Private Members"
    Dim m_IsDialogOpen As Boolean
    Dim m_IsDialogResultValid As Boolean
    ''' <summary>
    ''' Default title; it can be replaced through DialogTitle.
    ''' </summary>
    Dim m_DialogTitle As String = "Rights and Responsibilities"
    Dim m_IsDialogClose As Boolean
    Dim m_RightsandResponsibilities As RightsandResponsibilitiesVM
#End Region

#Region "Constructor"
    Public Sub New()
        ' Each instance starts with its own content view model, which the property can later
        ' replace.
        m_RightsandResponsibilities =
            New RightsandResponsibilitiesVM()
    End Sub

#End Region

    Public Property IsDialogOpen() As Boolean
        Get
            Return m_IsDialogOpen
        End Get

        Set(ByVal value As Boolean)
            m_IsDialogOpen = value
            RaisePropertyChanged(NameOf(IsDialogOpen))
        End Set
    End Property

    Public Property IsDialogResultValid() As Boolean
        Get
            Return m_IsDialogResultValid
        End Get

        Set(ByVal value As Boolean)
            m_IsDialogResultValid = value
            RaisePropertyChanged(NameOf(IsDialogResultValid))
        End Set
    End Property

    Public Property DialogTitle() As String
        Get
            Return m_DialogTitle
        End Get

        Set(ByVal value As String)
            m_DialogTitle = value
            RaisePropertyChanged(NameOf(DialogTitle))
        End Set
    End Property
    Public Property RightsandResponsibilitiesVM() As RightsandResponsibilitiesVM
        Get
            Return m_RightsandResponsibilities
        End Get

        Set(ByVal value As RightsandResponsibilitiesVM)
            m_RightsandResponsibilities = value
            RaisePropertyChanged(NameOf(RightsandResponsibilitiesVM))
        End Set
    End Property
    Private Sub Initialize()
        ' Called only from within the class; it discards the Boolean result.
        OnOpenRAR()
    End Sub
    Public Function OnOpenRAR() As Boolean
        ' The flag is set and then cleared with nothing in between, so bindings see two change
        ' notifications. The result is whatever IsDialogResultValid held beforehand.
        IsDialogOpen = True

        IsDialogOpen = False
        ' Equivalent to returning IsDialogResultValid directly.
        If IsDialogResultValid Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
