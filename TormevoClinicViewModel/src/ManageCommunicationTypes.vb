Imports System.Collections.ObjectModel

''' <summary>
''' The communication types of the current clinic, by name; a new one is added through the add
''' communication type popup, which opens this screen again once it is saved.
''' </summary>
Public Class ManageCommunicationTypes
    Inherits ViewModelBase

    Private m_CommunicationTypes As ObservableCollection(Of Model.CommunicationType)
    Private m_AddCommunicationTypePopup As AddCommunicationTypePopup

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

    ''' <summary>The add communication type popup, once Add has opened it.</summary>
    Public Property AddCommunicationTypePopup As AddCommunicationTypePopup
        Get
            Return m_AddCommunicationTypePopup
        End Get
        Set(value As AddCommunicationTypePopup)
            m_AddCommunicationTypePopup = value
            RaisePropertyChanged("AddCommunicationTypePopup")
        End Set
    End Property

    Public ReadOnly Property AddCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAdd)
        End Get
    End Property

    Private Sub OnAdd(param As Object)
        AddCommunicationTypePopup = New AddCommunicationTypePopup With {.ShowPopup = True}
    End Sub

End Class
