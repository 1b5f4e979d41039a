#Region " Imports "


Imports Tormevo.Framework

#End Region ' Imports

''' <summary>
''' ViewModel for Feedback
''' </summary>
Public Class FeedbackPopup
    Inherits PopupBase

#Region "Private field Declaration"
    Private m_PageTitle As String
    Private m_Message As String
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Overload for Empty constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' The sizes are given as strings, not numbers.
        ControlWidth = "640"
        ControlHeight = "480"
        IsHelpButtonVisible = False
    End Sub

    Public Sub New(Title As String, Message As String)
        ' MyClass.New runs this class's parameterless constructor, so the size and help-button
        ' settings apply before the fields are set.
        MyClass.New()
        ' The fields are set directly, so no PropertyChanged is raised during construction.
        m_PageTitle = Title
        m_Message = Message
    End Sub

#End Region '  Constructors

#Region "Public Properties"

    ''' <summary>
    ''' PageTitle
    ''' </summary>
    Public Overrides Property PageTitle() As String
        Get
            ' The getter reads m_PageTitle, and the setter writes both m_PageTitle and the base
            ' property, so a set changes what this getter returns.
            Return m_PageTitle
        End Get
        Set(ByVal value As String)
            m_PageTitle = value
            MyBase.PageTitle = value
        End Set
    End Property


    ''' <summary>
    ''' Exception Message label Property
    ''' </summary>
    Public ReadOnly Property ExceptionMessageLabel() As String
        Get
            ' The label is read from StringTable on every get.
            Return StringTable.FeedbackPopup.ExceptionMessageLabel
        End Get
    End Property

    ''' <summary>
    ''' Exception Message tooltip Property
    ''' </summary>
    Public ReadOnly Property ExceptionMessageToolTip() As String
        Get
            Return StringTable.FeedbackPopup.ExceptionMessageToolTip
        End Get
    End Property

    ''' <summary>
    ''' Copy to clipboard button Property
    ''' </summary>
    Public ReadOnly Property CopyToClipboardButtonLabel() As String
        Get
            Return StringTable.FeedbackPopup.CopyToClipboardButtonLabel
        End Get
    End Property

    ''' <summary>
    ''' Copy to clipboard tooltip Property
    ''' </summary>
    Public ReadOnly Property CopyToClipboardToolTip() As String
        Get
            Return StringTable.FeedbackPopup.CopyToClipboardToolTip
        End Get
    End Property

    ''' <summary>
    ''' Cancel button label Property
    ''' </summary>
    Public ReadOnly Property CancelButtonLabel() As String
        Get
            Return StringTable.FeedbackPopup.CancelButtonLabel
        End Get
    End Property

    ''' <summary>
    ''' Cancel button Tooltip Property
    ''' </summary>
    Public ReadOnly Property CancelButtonToolTip() As String
        Get
            Return StringTable.FeedbackPopup.CancelButtonToolTip
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the Message.
    ''' </summary>
    ''' <value>The Message.</value>
    Public Property Message() As String
        Get
            Return m_Message
        End Get
        Set(ByVal value As String)
            ' Object.Equals handles Nothing on either side, and an unchanged value raises no
            ' notification.
            If Not Object.Equals(m_Message, value) Then
                m_Message = value
                RaisePropertyChanged("Message")
            End If
        End Set
    End Property

#End Region ' Properties

#Region "Command"

    ''' <summary>
    ''' Command for CopyToClipboard
    ''' </summary>
    Public ReadOnly Property CopyToClipboardCommand() As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built on every read.
            Return New RelayCommand(AddressOf OnCopyToClipboard)
        End Get
    End Property

#End Region ' Command

#Region "Command Methods"

    ''' <summary>
    ''' Handles when the CopyToClipboardCommand is executed.
    ''' </summary>
    Public Sub OnCopyToClipboard(ByVal value As Object)
        ' A Nothing or whitespace-only message puts an empty string on the clipboard. SetText
        ' can throw if another process holds the clipboard open.
        If Not System.String.IsNullOrWhiteSpace(Message) Then
            Windows.Clipboard.SetText(Message)
        Else
            Windows.Clipboard.SetText(String.Empty)
        End If
    End Sub

#End Region '  Command Methods

End Class
