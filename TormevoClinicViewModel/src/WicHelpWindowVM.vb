' Holds the data for a help window: a URI to display and a window title, which the constructor
' takes from a string-table entry. Both setters raise PropertyChanged so a bound window picks up
' changes.
Imports System.Xml.Serialization
Public Class WicHelpWindowVM
    Inherits ViewModelBase

    Sub New()
        m_WindowTitle = StringTable.TormevoWICHelp
    End Sub

    Private m_WicHelpUri As System.Uri
    Public Property WicHelpUri() As System.Uri
        Get
            Return m_WicHelpUri
        End Get
        Set(ByVal value As System.Uri)
            m_WicHelpUri = value
            RaisePropertyChanged("WicHelpUri")
        End Set
    End Property


    Private m_WindowTitle As String
    Public Property WindowTitle() As String
        Get
            Return m_WindowTitle
        End Get
        Set(ByVal value As String)
            m_WindowTitle = value
            RaisePropertyChanged("WindowTitle")
        End Set
    End Property
End Class
