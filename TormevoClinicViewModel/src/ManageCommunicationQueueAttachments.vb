''' <summary>
''' Backs an attachment popup where the user adds files through an open-file dialog, removes the
''' selected one, and confirms with OK. OK hides the popup and raises OKButtonPressed. The
''' collection passed to the constructor is used directly, not copied, so additions and removals
''' land in the caller's collection as they happen, and the event hands back that same instance.
''' </summary>
Public Class ManageCommunicationQueueAttachments
    Inherits ViewModelBase

#Region "Private Variables"

    Private m_ShowPopup As Boolean
    Private m_Attachments As New ObjectModel.ObservableCollection(Of ManageCommunicationAttachment)
    Private m_SelectedAttachment As ManageCommunicationAttachment

#End Region

#Region "EventHandlers"

    ''' <summary>
    ''' The argument is the live Attachments collection, not a snapshot.
    ''' </summary>
    Public Event OKButtonPressed(ByVal _Attachments As ObjectModel.ObservableCollection(Of ManageCommunicationAttachment))

#End Region

#Region "Properties"

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property Attachments() As ObjectModel.ObservableCollection(Of ManageCommunicationAttachment)
        Get
            Return m_Attachments
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of ManageCommunicationAttachment))
            m_Attachments = value
            RaisePropertyChanged("Attachments")
        End Set
    End Property

    Public Property SelectedAttachment() As ManageCommunicationAttachment
        Get
            Return m_SelectedAttachment
        End Get
        Set(ByVal value As ManageCommunicationAttachment)
            m_SelectedAttachment = value
            RaisePropertyChanged("SelectedAttachment")
        End Set
    End Property

#End Region

    Public Sub New(ByVal _Attachments As ObjectModel.ObservableCollection(Of ManageCommunicationAttachment))
        ' A Nothing argument is replaced with an empty collection so the add and remove commands
        ' start with a collection to work on.
        Attachments = _Attachments
        If Attachments Is Nothing Then
            Attachments = New ObjectModel.ObservableCollection(Of ManageCommunicationAttachment)
        End If

        HelpLink = Help.Communication_Attachment

    End Sub

#Region "Commands"
    Public ReadOnly Property AddFile As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddFile)
        End Get
    End Property

    Public ReadOnly Property OK As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnOK)
        End Get
    End Property

    Public ReadOnly Property RemoveAttachment As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveAttachment)
        End Get
    End Property
#End Region


#Region "Command Handlers"
    Private Sub OnAddFile(ByVal param As Object)
        Dim __OpenFileDialog As New Microsoft.Win32.OpenFileDialog
        ' Set filter for file extension
        __OpenFileDialog.Filter = "Text documents (*.*)|*.*"

        ' The dialog result is not checked; a cancelled dialog leaves FileName empty, which the
        ' test below treats as nothing chosen.
        __OpenFileDialog.ShowDialog()

        If Not String.IsNullOrEmpty(__OpenFileDialog.FileName) Then
            ' Duplicates are found by exact, case-sensitive comparison of the full path, so the
            ' same path chosen twice is added only once.
            Dim __Attachment As New ManageCommunicationAttachment With {.Attachment = __OpenFileDialog.FileName}
            'Check duplicate file
            If Not Attachments.Any(Function(x) x.Attachment = __Attachment.Attachment) Then
                Attachments.Add(__Attachment)
            End If
        End If
    End Sub
    Private Sub OnOK(ByVal param As Object)
        ' The popup is hidden before any OKButtonPressed listener runs.
        ShowPopup = False
        RaiseEvent OKButtonPressed(Attachments)
    End Sub

    Private Sub OnRemoveAttachment(ByVal param As Object)
        ' With no selection, or with an item already gone, the collection is unchanged;
        ' SelectedAttachment is not cleared after a removal.
        Attachments.Remove(SelectedAttachment)
    End Sub
#End Region

End Class
