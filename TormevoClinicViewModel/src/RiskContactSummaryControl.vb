' Backs the risk contact summary panel: it holds the risk entries to display and exposes a
' Navigate command that opens the risk contact view. The command is enabled only when URL is
' RiskContact and the current user has access to the social contact secured object. Running it
' with the RiskContact parameter publishes the navigation event, provided a current individual is
' set.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Framework
Imports System.Windows
Imports Tormevo.Clinic.ViewModel.Events

Public Class RiskContactSummaryControl
    Inherits ViewModelBase
    Public Property Type As String
    Public Property URL As String
    Public Property IsContactVisible As Boolean = True
    '---- Collection to hold RiskContentcontol
    Private m_RiskContentControls As ObservableCollection(Of RiskContentControl) = New ObservableCollection(Of RiskContentControl)

    Public Property RiskContentControls() As ObservableCollection(Of RiskContentControl)
        Get
            ''--- Return the collection of content controls
            Return m_RiskContentControls
        End Get
        Set(ByVal value As ObservableCollection(Of RiskContentControl))
            ' Replacing the collection raises no property change notification, so views bound to
            ' the old instance keep showing it.
            m_RiskContentControls = value

        End Set
    End Property

    Public ReadOnly Property Navigate As ICommand
        Get
            Return New RelayCommand(AddressOf OnNavigate, AddressOf CanExecuteNavigateCommand)
        End Get
    End Property

    Private Function CanExecuteNavigateCommand(ByVal Path As Object) As Boolean
        If Not String.IsNullOrEmpty(URL) Then
            Select Case URL
                Case "RiskContact"
                    Return SecurityManager.HasAccess(Model.SecuredObject.SocialContact, True)
            End Select
        Else
            Return False
        End If
    End Function

    Private Sub OnNavigate(ByVal Path As Object)
        ' Path must not be Nothing, because ToString is called on it; any value other than
        ' RiskContact does nothing.
        Select Case Path.ToString()
            Case "RiskContact"
                OnRiskContact()

        End Select
    End Sub

    ''' <summary>
    ''' Navigate To Social Risk Contact Screen
    ''' </summary>
    Private Sub OnRiskContact()
        If ParticipantServicesNavigationManager.Current.CurrentIndividual Is Nothing Then
            Return
        End If

        ' navigate
        EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent)().Publish(CType("RiskContactView", NavMgrNavigationPayload))
        Return
    End Sub
    Public Sub New()
    End Sub

End Class
