' Base view model for user-control pages that passes its title and image resource to the rest of
' the application through the event aggregator as they are set.
Imports Tormevo.Clinic.ViewModel.Events

Public Class CustomUserControlViewModelBase

Inherits NotifyPropertyChangedBase

Private m_PageTitle As String

Private m_ImageResource As String

Private m_PageIsDirty As Boolean


    ''' <summary>
    ''' PageTitle
    ''' </summary>
    Public Property PageTitle() As String
        Get
            Return m_PageTitle
        End Get
        Set(ByVal value As String)
            m_PageTitle = value
            RaisePropertyChanged("PageTitle")
            EventAggregatorservice.EventService.GetEvent(Of SetPageTitleEvent)().Publish(value)
        End Set
    End Property

    Public Property ImageResource() As String
        Get
            Return m_ImageResource
        End Get
        Set(Value As String)
            m_ImageResource = Value
            ' Unlike PageTitle, this setter raises no property-changed notification and only
            ' publishes the event.
            EventAggregatorservice.EventService.GetEvent(Of SetContentPageImageResourceEvent)().Publish(Value)
        End Set
    End Property

End Class
