' Backs a popup with an upload command and a cancel command. Each command closes the popup through
' ShowPopup, which raises a change notification, and raises a parameterless event for the owner to
' handle.
Option Strict On
Public Class SurveyDistributionListExportPopup
    Inherits ViewModelBase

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

    Public Sub New()

    End Sub

    Public Event CancelButtonPressed()
    Public Event UploadButtonPressed()

    ''' <summary>
    ''' The getter creates a new RelayCommand on each read.
    ''' </summary>
    Public ReadOnly Property UplaodCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnUpload)
        End Get
    End Property


    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    Private Sub OnUpload(ByVal value As Object)
        Try
            ' The event fires before the popup is hidden, so if a handler throws, the exception is
            ' rethrown and the popup stays open.
            RaiseEvent UploadButtonPressed()
            ShowPopup = False
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        ' The popup is hidden before handlers run.
        ShowPopup = False
        RaiseEvent CancelButtonPressed()
    End Sub

End Class
