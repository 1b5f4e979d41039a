' Holds free-text notes and a visibility flag for a popup dialog; each setter raises a change
' notification under its property name so bound views refresh. OK and Cancel both only hide the
' popup, and Cancel first clears validation errors, so neither command changes or discards Notes.
Imports System.Windows.Input
Imports Tormevo.Framework
Public Class AuthorizationDetail
    Inherits ViewModelBase

    Private m_Notes As String
    Public Property Notes() As String
        Get
            Return m_Notes
        End Get
        Set(ByVal value As String)
            m_Notes = value
            RaisePropertyChanged("Notes")
        End Set
    End Property

    Private m_ShowPopup As Boolean

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property OkCommand() As ICommand
        Get
            ' Each read builds a new RelayCommand instance rather than returning a cached one.
            Return New RelayCommand(AddressOf OnOk)
        End Get
    End Property

    Public ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnOk(ByVal value As Object)
        ShowPopup = False
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        ' Errors are cleared before hiding, so the popup does not show stale validation messages
        ' when it is next opened.
        ClearAllValidationErrors()
        ShowPopup = False
    End Sub

End Class
