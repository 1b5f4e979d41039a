' Backs an accept/cancel popup that shows agreement text loaded from a file. The constructor
' chooses an app-settings key, and Text resolves that key to a file beside the executing assembly.
' The save and cancel commands close the popup, set whether accept may run again, and raise events
' for the host to handle.
Imports System.Data.Common
Imports System.Web.UI
Imports Tormevo.Framework.File
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

Public Class ReleaseForm
    Inherits ViewModelBase
    Private m_FilePath As String
    Private m_FileKey As String
    ''' <summary>
    ''' True means accept is allowed. It starts True, OnSave sets it to False and OnCancel sets it
    ''' back to True.
    ''' </summary>
    Private m_DisableAcceptButton As Boolean = True
    Private m_ShowPopup As Boolean
    Private m_PopupTitle As String
    Public ReadOnly Property Text As String
        Get
            ' The file is read again on every get. Lines are joined with single spaces, so lines
            ' "A" and "B" become "A B".
            Dim lRows As List(Of String) = ReadTextFile(AppendExecutingAssemblyLocation(System.Configuration.ConfigurationManager.AppSettings(FileKey)))
            Return String.Join(" ", lRows.ToArray())
        End Get
    End Property

    Public Property FileKey As String
        Get
            Return m_FileKey
        End Get
        Set(value As String)
            m_FileKey = value
            RaisePropertyChanged("FileKey")
        End Set
    End Property

    Public Property DisableAcceptButton As Boolean
        Get
            Return m_DisableAcceptButton
        End Get
        Set(value As Boolean)
            m_DisableAcceptButton = value
            RaisePropertyChanged("DisableAcceptButton")

        End Set
    End Property

    Public Property PopupTitle As String
        Get
            Return m_PopupTitle
        End Get
        Set(value As String)
            m_PopupTitle = value
            RaisePropertyChanged("PopupTitle")
        End Set
    End Property
    Sub New(FileName As String)
        ' Only the exact name ReturnAgreement selects the return agreement text. Any other name,
        ' including Nothing, selects the release form key.
        If FileName = "ReturnAgreement" Then
            FileKey = "ReturnAgreement_TextPath"
        Else
            FileKey = "ReleaseForm_TextPath"
        End If

    End Sub
    Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Event AcceptButtonPressed()
    Public Event CancelButtonPressed()
    Private Function AppendExecutingAssemblyLocation(Location As String) As String
        ' Joins with a literal backslash, so the setting must hold a path relative to the
        ' assembly's folder.
        Return IO.Path.GetDirectoryName([System].Reflection.Assembly.GetExecutingAssembly().Location) & "\" & Location
    End Function
    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            ' A new command is built on each read. Save can run only while the page is editable
            ' and DisableAcceptButton is True.
            Return New RelayCommand(Sub(o) OnSave(o), Function(o) Not PageIsReadOnly AndAlso DisableAcceptButton)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(o) OnCancel(o))
        End Get
    End Property
    Private Sub OnSave(ByVal param As Object)
        Me.ShowPopup = False
        ' Setting this to False makes the save command's CanExecute fail, which blocks a second
        ' accept until cancel resets it.
        DisableAcceptButton = False
        RaiseEvent AcceptButtonPressed()

    End Sub
    Private Sub OnCancel(ByVal param As Object)
        Me.ShowPopup = False
        DisableAcceptButton = True
        RaiseEvent CancelButtonPressed()
    End Sub
End Class
