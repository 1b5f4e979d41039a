''' <summary>
''' Holds the state of an ineligibility notice dialog and signals the view through property-change
''' notifications. OnOpenNotice first passes IneligibilityReasons to the nested
''' IneligibilityNoticeVM, which builds the notice text from them. It then sets IsDialogOpen to True
''' and immediately back to False, so the view sees only the two notifications. Finally it returns
''' whatever IsDialogResultValid holds afterwards, so only a result recorded while those
''' notifications are handled is reported. The notice model starts as a parameterless
''' IneligibilityNoticeVM and the reasons as an empty list, so opening with no reasons gives empty
''' notice text.
''' </summary>
Public Class IneligibilityNoticeControlVM
    Inherits ViewModelBase

#Region "Fields"

    Private m_IsDialogOpen As Boolean
    Private m_IsDialogResultValid As Boolean
    Private m_DialogTitle As String = "Ineligibility Notice"
    Private m_IsDialogClose As Boolean
    Private m_IneligibilityReasons As List(Of String) = New List(Of String)()
    Private m_IneligibilityNotice As IneligibilityNoticeVM = New IneligibilityNoticeVM
#End Region

#Region "Properties"

    Public Property IsDialogOpen As Boolean
        Get
            Return m_IsDialogOpen
        End Get
        Set(ByVal value As Boolean)
            m_IsDialogOpen = value
            RaisePropertyChanged("IsDialogOpen")
        End Set
    End Property


    Public Property IsDialogResultValid As Boolean
        Get
            Return m_IsDialogResultValid
        End Get
        Set(ByVal value As Boolean)
            m_IsDialogResultValid = value
            RaisePropertyChanged("IsDialogResultValid")
        End Set
    End Property

    Public Property DialogTitle As String
        Get
            Return m_DialogTitle
        End Get
        Set(ByVal value As String)
            m_DialogTitle = value
            RaisePropertyChanged("DialogTitle")
        End Set
    End Property

    Public Property IneligibilityNoticeVM As IneligibilityNoticeVM
        Get
            Return m_IneligibilityNotice
        End Get
        Set(ByVal value As IneligibilityNoticeVM)
            m_IneligibilityNotice = value
            RaisePropertyChanged("IneligibilityNoticeVM")
        End Set
    End Property

    Public Property IneligibilityReasons As List(Of String)
        Get
            Return m_IneligibilityReasons
        End Get
        Set(ByVal value As List(Of String))
            m_IneligibilityReasons = value
            RaisePropertyChanged("IneligibilityReasons")
        End Set
    End Property

#End Region
    Public Function OnOpenNotice() As Boolean
        Me.IneligibilityNoticeVM.IneligibilityReasons = IneligibilityReasons
        IsDialogOpen = True
        IsDialogOpen = False
        If IsDialogResultValid Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
