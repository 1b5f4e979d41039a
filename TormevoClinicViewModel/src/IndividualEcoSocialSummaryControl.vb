' Backs an individual's eco-social summary panel: the constructor copies the individual's child
' flag, RiskContentControls holds the risk entries shown, and the Navigate command moves to the
' risk contact view. Whether the command can run depends on URL, but what it does depends on the
' parameter passed when it runs. Navigation happens only when the participant navigation manager
' has a current individual.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model
Imports System.Windows
Imports Tormevo.Clinic.ViewModel.Events

Public Class IndividualEcoSocialSummaryControl
    Inherits ViewModelBase
    Public Property Type As String
    Public Property URL As String
    Public Property IsVisible As Boolean = True
    Public Property IsChild As Boolean = False
    '---- Collection to hold RiskContentcontol
    Private m_RiskContentControls As ObservableCollection(Of RiskContentControl) = New ObservableCollection(Of RiskContentControl)

    ''' <summary>
    ''' Individual must not be Nothing, since its IsChild flag is read straight away.
    ''' </summary>
    Public Sub New(ByVal Individual As Individual)
        If Individual.IsChild Then
            IsChild = True
        Else
            IsChild = False
        End If
    End Sub

    Public Property RiskContentControls() As ObservableCollection(Of RiskContentControl)
        Get
            ''--- Return the collection of content controls
            Return m_RiskContentControls
        End Get
        Set(ByVal value As ObservableCollection(Of RiskContentControl))
            m_RiskContentControls = value

        End Set
    End Property

    ''' <summary>
    ''' A new RelayCommand is built on every read, so each binding gets its own instance wired to
    ''' the two methods below.
    ''' </summary>
    Public ReadOnly Property Navigate As ICommand
        Get
            Return New RelayCommand(AddressOf OnNavigate, AddressOf CanExecuteNavigateCommand)
        End Get
    End Property

    ''' <summary>
    ''' An empty URL, or any URL other than SocialContact, yields False; the second case falls
    ''' through the Select to the function's default value.
    ''' </summary>
    Private Function CanExecuteNavigateCommand(ByVal Path As Object) As Boolean
        If Not String.IsNullOrEmpty(URL) Then
            Select Case URL
                Case "SocialContact"
                    Return SecurityManager.HasAccess(SecuredObject.SocialView, True)
            End Select
        Else
            Return False
        End If
    End Function

    Private Sub OnNavigate(ByVal Path As Object)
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

End Class
