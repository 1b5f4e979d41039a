''' <summary>
''' Popup that shows a captured signature read-only.
''' </summary>
Public Class ViewSignature
    Inherits ViewModelBase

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

    Private ReadOnly m_Signature As Model.Signature
    Private ReadOnly m_DisplaySignerName As Boolean

    Public Sub New()
    End Sub

    ''' <summary>Shows that signature; DisplaySignerName tells whether the signer's name is shown with it.</summary>
    Public Sub New(ByVal Signature As Model.Signature, ByVal DisplaySignerName As Boolean)
        m_Signature = Signature
        m_DisplaySignerName = DisplaySignerName
    End Sub

    Public ReadOnly Property Signature As Model.Signature
        Get
            Return m_Signature
        End Get
    End Property

    Public ReadOnly Property DisplaySignerName As Boolean
        Get
            Return m_DisplaySignerName
        End Get
    End Property

    ''' <summary>Where the signature's image file is; Nothing when there is no signature.</summary>
    Public ReadOnly Property SignatureFilePath As String
        Get
            Return If(m_Signature Is Nothing, Nothing, m_Signature.LocalFilePath)
        End Get
    End Property

End Class
