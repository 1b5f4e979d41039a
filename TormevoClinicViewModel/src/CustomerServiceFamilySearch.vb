' Adds a ShowPopup flag that raises a change notification to the base family search, so a view can
' bind popup visibility to it. The constructor fixes the first two base flags to True and False.
Imports Tormevo.ProxyService
Imports System.Windows.Controls.Primitives
Imports System.Windows
Public Class CustomerServiceFamilySearch

    Inherits FamilySearch


    Public Sub New(HideUnassignedLocalAgencies As Boolean)
        MyBase.New(True, False, HideUnassignedLocalAgencies)
    End Sub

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

End Class
