' Shows one status message at a time from the messages published through
' ShowStatusMessageBoxEvent. Each received message is stored in a list. The first message is shown
' at once if nothing is being shown yet. When the view runs MessageDisplayCompleteCommand, the
' newest recent message that is newer than the current one takes its place. Unload removes the
' subscription made in the constructor.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Events
Public Class StatusMessageBoxViewModel
    Inherits ViewModelBase

#Region "Fields"
    Private m_StatusMessageList As System.Collections.ObjectModel.ObservableCollection(Of StatusMessageEventArgs)
    ''' <summary>
    ''' Stays Nothing until the first message arrives, so that message is displayed immediately.
    ''' </summary>
    Private m_CurrentStatusMessage As StatusMessageEventArgs = Nothing
#End Region

#Region "Properties"
    '''<summary>
    ''' Properties: CurrentStatusMessage.
    '''</summary>
    Public Property CurrentStatusMessage() As StatusMessageEventArgs
        Get
            Return m_CurrentStatusMessage
        End Get
        Set(ByVal value As StatusMessageEventArgs)
            m_CurrentStatusMessage = value
            ' Notifies the bound view so it shows the new message.
            RaisePropertyChanged("CurrentStatusMessage")
        End Set
    End Property
#End Region

#Region "Methods"
    '''<summary>
    ''' Initializes a new instance of the StatusMessageBox class.
    '''</summary>
    Public Sub New()
        m_StatusMessageList = New System.Collections.ObjectModel.ObservableCollection(Of StatusMessageEventArgs)
        'Subscribe to events
        EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent)().Subscribe(AddressOf OnReceiveStatusMessage, ThreadOption.UIThread)

    End Sub

    Public Overrides Sub Unload()
        MyBase.Unload()
        'Unsubscribe to events
        EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent)().Unsubscribe(AddressOf OnReceiveStatusMessage)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread because of the subscription option. Every message is stored, even when
    ''' it is not displayed now, so a later completion can pick it.
    ''' </summary>
    Private Sub OnReceiveStatusMessage(PassedMessage As StatusMessageEventArgs)
        m_StatusMessageList.Add(PassedMessage)

        DisplayNextMessage(PassedMessage)
    End Sub

    Public ReadOnly Property MessageDisplayCompleteCommand() As System.Windows.Input.ICommand
        Get
            ' Each read builds a new command object, and the command parameter is ignored.
            Return New RelayCommand(AddressOf OnMessageDisplayCompleteCommand)
        End Get
    End Property

    Private Sub OnMessageDisplayCompleteCommand(ByVal Path As Object)
        ' If CurrentStatusMessage is Nothing, this does nothing.
        DisplayNextMessage(CurrentStatusMessage)
    End Sub

    ''' <summary>
    ''' PassedMessage is only checked for Nothing, and it is displayed only when nothing is current.
    ''' Otherwise the message is chosen from the list.
    ''' </summary>
    Private Sub DisplayNextMessage(PassedMessage As StatusMessageEventArgs)

        'First check to see if we've got anything in our list
        If Not PassedMessage Is Nothing Then
            If Not m_StatusMessageList Is Nothing Then
                If CurrentStatusMessage Is Nothing Then
                    CurrentStatusMessage = PassedMessage
                Else
                    'Let's see if there are any more recent messages in the list.
                    Dim Results = From Item In m_StatusMessageList Where Item.MessageCreatedTime > CurrentStatusMessage.MessageCreatedTime And Item.MessageCreatedTime > TormevoDateTime.Now - TimeSpan.FromMinutes(2)

                    ' For example, with the current message at T and now at T+3min, a message at
                    ' T+30s is excluded as older than two minutes, while one at T+2min qualifies.
                    If Results.Count > 0 Then
                        'Let's get the most recent message
                        Dim MostRecentItem As StatusMessageEventArgs = Nothing

                        MostRecentItem = Results.OrderByDescending(Function(Item) Item.MessageCreatedTime).FirstOrDefault

                        If Not MostRecentItem Is Nothing Then
                            ' If no message qualifies, the current message stays.
                            CurrentStatusMessage = MostRecentItem
                        End If
                    End If
                End If

            End If
        End If
    End Sub
#End Region

End Class
