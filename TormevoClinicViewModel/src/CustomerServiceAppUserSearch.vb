' Adapts the base user search for popup use: setting ShowPopup notifies bound views, and the
' cancel command hides the popup by clearing that flag.
Imports System.Windows.Input
Imports Tormevo.ProxyService
Imports System.Windows.Controls.Primitives
Imports System.Windows
Public Class CustomerServiceAppUserSearch
    Inherits AppUserSearch

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' Each read returns a new RelayCommand, and OnCancel ignores the argument it receives.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(NavigateTo As Object)
        ShowPopup = False
    End Sub

    Public Sub New()
        MyBase.New(True)
        IsCancelVisible = True
    End Sub

End Class
