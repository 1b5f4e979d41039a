''' <summary>
''' Popup that captures a signature on the signature pad. SaveButtonPressed is raised once the
''' signature is taken; screens that take a signature as part of their own work derive from it.
''' </summary>
Public Class SignatureVM
    Inherits ViewModelBase

    Public Event SaveButtonPressed()
    ''' <summary>
    ''' The signature pad's answer to a request; its handler type is the callback a
    ''' SignaturePadRequestEventArgs carries.
    ''' </summary>
    Public Event SignaturePadResponse(ByVal sender As Object, ByVal e As SignaturePadResponseEventArgs)

    Public Sub New()
        Me.New(New Model.Signature, New MessageBoxVM)
    End Sub

    Public Sub New(ByVal Signature As Model.Signature, ByVal MessageBoxVM As MessageBoxVM)
        m_Signature = Signature
        Me.MessageBoxVM = MessageBoxVM
    End Sub

    Private m_Signature As Model.Signature
    ''' <summary>
    ''' The signature being captured.
    ''' </summary>
    Public ReadOnly Property Signature As Model.Signature
        Get
            Return m_Signature
        End Get
    End Property

    Private m_PopupTitle As String
    Public Property PopupTitle As String
        Get
            Return m_PopupTitle
        End Get
        Set(value As String)
            m_PopupTitle = value
            RaisePropertyChanged("PopupTitle")
        End Set
    End Property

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

    Protected Overridable Sub OnSave(ByVal Param As Object)
        RaiseEvent SaveButtonPressed()
    End Sub

    ''' <summary>
    ''' Save used where no signature pad is attached.
    ''' </summary>
    Protected Overridable Sub OnSaveFake(ByVal Param As Object)
        RaiseEvent SaveButtonPressed()
    End Sub
End Class
