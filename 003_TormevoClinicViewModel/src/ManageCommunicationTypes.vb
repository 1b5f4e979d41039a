Imports System.Collections.ObjectModel

''' <summary>
''' The communication types of the current clinic, by name; a new one is added through the add
''' communication type popup, which opens this screen again once it is saved.
''' </summary>
Public Class ManageCommunicationTypes
    Inherits ViewModelBase

    Private m_CommunicationTypes As ObservableCollection(Of Model.CommunicationType)

    Public Sub New()
        CommunicationTypes = New ObservableCollection(Of Model.CommunicationType)(
            Model.CommunicationType.GetCommunicationTypeByClinicID(Model.Clinic.Current.ID).OrderBy(Function(_Type) _Type.Name))
    End Sub

    Public Property CommunicationTypes As ObservableCollection(Of Model.CommunicationType)
        Get
            Return m_CommunicationTypes
        End Get
        Set(value As ObservableCollection(Of Model.CommunicationType))
            m_CommunicationTypes = value
            RaisePropertyChanged("CommunicationTypes")
        End Set
    End Property

End Class
