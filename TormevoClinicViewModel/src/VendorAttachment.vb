' Provides the popup for managing a list of files attached to a vendor communication, where each
' entry holds only a file path. The list passed to the constructor is the one the popup edits: Add
' File appends the path chosen in an open-file dialog, Remove deletes the selected entry after a
' Yes/No prompt, and OK or Cancel hides the popup and hands the list back through OKButtonPressed.
Imports System.Collections.ObjectModel

''' <summary>
''' Holds a single attachment's file path and raises a change notice when it is set.
''' </summary>
Public Class CommunicationAttachment : Inherits ViewModelBase
    Public Sub New()

    End Sub
    Private m_Attachment As String
    Public Property Attachment() As String
        Get
            Return m_Attachment
        End Get
        Set(ByVal value As String)
            m_Attachment = value
            RaisePropertyChanged("Attachment")
        End Set
    End Property
End Class

Public Class VendorCommunicationAttachment : Inherits ViewModelBase
    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    ''' <summary>
    ''' Begins as an empty collection, then is replaced by the list handed to the constructor.
    ''' </summary>
    Private m_Attachments As New ObservableCollection(Of CommunicationAttachment)
    Public Property Attachments() As ObservableCollection(Of CommunicationAttachment)
        Get
            Return m_Attachments
        End Get
        Set(ByVal value As ObservableCollection(Of CommunicationAttachment))
            m_Attachments = value
            RaisePropertyChanged("Attachments")
        End Set
    End Property

    Private m_SelectedAttachment As CommunicationAttachment
    Public Property SelectedAttachment() As CommunicationAttachment
        Get
            Return m_SelectedAttachment
        End Get
        Set(ByVal value As CommunicationAttachment)
            m_SelectedAttachment = value
            RaisePropertyChanged("SelectedAttachment")
        End Set
    End Property

    ''' <summary>
    ''' The caller's collection object itself is stored, not a copy, so adds and removes made here
    ''' show up in the caller's list before OK is pressed.
    ''' </summary>
    Public Sub New(ByVal _Attachments As ObservableCollection(Of CommunicationAttachment))
        Attachments = _Attachments
        HelpLink = Help.Communication_Attachment
    End Sub
    ''' <summary>
    ''' Carries the current collection, which is a new one only if OnAddFile had to create it
    ''' because Attachments was Nothing.
    ''' </summary>
    Public Event OKButtonPressed(_Attachments As ObservableCollection(Of CommunicationAttachment))

    Public ReadOnly Property AddFile() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddFile)
        End Get
    End Property

    Public ReadOnly Property OK() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnOK)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            ' Cancel runs OnOK, so it also hides the popup and raises OKButtonPressed, keeping
            ' every change made to the list.
            Return New RelayCommand(AddressOf OnOK)
        End Get
    End Property

    Public ReadOnly Property RemoveAttachment As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveAttachment)
        End Get
    End Property


    Private Sub OnAddFile(ByVal param As Object)
        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.FileName = "Document"
        ' The *.* pattern lets any file be chosen despite the "Text documents" label.
        dlg.Filter = "Text documents (*.*)|*.*"
        ' ShowDialog returns a nullable Boolean; only True, the user confirming a file, adds an
        ' entry.
        Dim result? As Boolean = dlg.ShowDialog()
        If result = True Then
            Dim attachment As New CommunicationAttachment()
            attachment.Attachment = dlg.FileName
            ' Guards against a Nothing collection having been passed in or assigned, so the first
            ' added file still has a list to go into.
            If Me.Attachments Is Nothing Then Me.Attachments = New ObservableCollection(Of CommunicationAttachment)
            Me.Attachments.Add(attachment)
        End If

    End Sub

    Private Sub OnOK(ByVal param As Object)
        ShowPopup = False
        RaiseEvent OKButtonPressed(Me.Attachments)
    End Sub

    Private Sub OnRemoveAttachment(ByVal param As Object)
        ' Removal waits for the Yes/No prompt; OnCancelPromptClosed does the actual removal.
        ShowMessageBox(StringTable.CaseLoad.PotentialEligible.PromptMessages.DeleteConfirmation, "Delete Confirmation", Windows.MessageBoxButton.YesNo, Windows.MessageBoxImage.Question, AddressOf OnCancelPromptClosed, False)
    End Sub
    Private Sub OnCancelPromptClosed(e As MessageBoxButtonPressedEventArgs)
        ' Remove deletes only the first matching entry, and does nothing when nothing is selected
        ' or the entry is not in the list.
        If e.Result = MessageBoxResult.Yes AndAlso Me.Attachments IsNot Nothing Then
            Me.Attachments.Remove(SelectedAttachment)
        End If
    End Sub

End Class
