' Extends FamilySearch with a bindable ShowPopup flag whose setter raises a change notification so
' bound views can open or close a popup.
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Clinic.ViewModel.EventAggregatorservice
Imports Tormevo.Clinic.ViewModel.Events

Public Class IssueProductItemFamilySearch
    Inherits FamilySearch

    Private m_ShowPopup As Boolean

    Public Sub New()
        MyBase.New(True, False)
    End Sub

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
End Class
