' Bindable holder for a list of EDD entries and the selected EDD text, using ViewModelBase for
' change notification.
Imports Tormevo.Framework.Infrastructure

''' <summary>
''' EDD List
''' </summary>
Public Class EDDList
    Inherits ViewModelBase


    Private m_EDDListItems As New List(Of EDDListItem)
    Private m_SelectedEDD As String

    Public Property EDDListItems As List(Of EDDListItem)
        Get
            Return m_EDDListItems
        End Get
        Set(value As List(Of EDDListItem))
            m_EDDListItems = value
        End Set
    End Property

    Public Property SelectedEDD As String
        Get
            Return m_SelectedEDD
        End Get
        Set(value As String)
            m_SelectedEDD = value
            ' The string must match the property name exactly, or bound views miss the update.
            RaisePropertyChanged("SelectedEDD")
        End Set
    End Property

End Class
