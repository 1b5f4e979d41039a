' Backs a yes/no confirmation popup. Message and ShowPopup raise change notifications through
' ViewModelBase so a bound view can refresh. The Yes and No commands both hide the popup and then
' raise the matching event, leaving the owner to act on the user's answer.
Imports Tormevo.Framework.Controls
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Framework

Public Class VendorCommunicationExport
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Private m_Message As String
    Public Event NoButtonPressed()
    Public Event YesButtonPressed()

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property Message() As String
        Get
            Return m_Message
        End Get
        Set(value As String)
            m_Message = value
            RaisePropertyChanged("Message")
        End Set
    End Property


    Public Sub New(_Subject As String, _Template As String)
        Message = "Create communication log entries for vendors included in export file?"
    End Sub

    Public ReadOnly Property No() As ICommand
        Get
            ' A new RelayCommand is built on every read of this property, and each one routes to
            ' OnNo.
            Return New RelayCommand(AddressOf OnNo)
        End Get
    End Property

    Public ReadOnly Property Yes() As ICommand
        Get
            Return New RelayCommand(AddressOf OnYes)
        End Get
    End Property

    Private Sub OnNo(param As Object)
        ' The popup is hidden before the event is raised, so handlers already see ShowPopup as
        ' False.
        ShowPopup = False
        RaiseEvent NoButtonPressed()
    End Sub

    Private Sub OnYes(param As Object)
        ShowPopup = False
        RaiseEvent YesButtonPressed()
    End Sub
End Class
