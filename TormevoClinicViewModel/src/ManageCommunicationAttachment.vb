''' <summary>
''' Holds an attachment string and an attach-all flag for binding. Each setter stores the value and
''' raises a change notification under its own property name.
''' </summary>
Public Class ManageCommunicationAttachment
    Inherits ViewModelBase

    Private m_Attachment As String
    Private m_AttachAllChecked As Boolean
    Public Sub New()

    End Sub

    Public Property Attachment As String
        Get
            Return m_Attachment
        End Get
        Set(value As String)
            m_Attachment = value
            RaisePropertyChanged("Attachment")
        End Set
    End Property
    Public Property AttachAllChecked As Boolean
        Get
            Return m_AttachAllChecked
        End Get
        Set(value As Boolean)
            m_AttachAllChecked = value
            RaisePropertyChanged("AttachAllChecked")
        End Set
    End Property

End Class
