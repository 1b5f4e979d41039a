' Keeps a history of status messages received through the event service and toggles a panel that
' shows them. ShowStatusMessageBoxEvent messages are appended on the UI thread, and
' ClearStatusMessageBoxHistoryEvent empties the history. Opening the panel publishes
' AutoLogOffWarningDisplayed and closing it publishes AutoLogOffWarningClosed, so auto log-off is
' held off while the history is viewed.
Imports Tormevo.Framework.Events
Imports Tormevo.Clinic.ViewModel.Events
Imports Microsoft.Practices.Composite.Presentation.Events
Imports System.Windows.Input

Public Class StatusMessageHistoryViewModel
    Inherits ViewModelBase

#Region "Fields"
    Private m_StatusMessageList As Collections.ObjectModel.ObservableCollection(Of StatusMessageEventArgs)
    Private m_ShowStatusMessageHistoryControl As Boolean = False
#End Region

#Region "Properties"

#Region "StatusMessageList"
    Public Property StatusMessageList() As Collections.ObjectModel.ObservableCollection(Of StatusMessageEventArgs)
        Get
            Return m_StatusMessageList
        End Get
        Set(ByVal value As Collections.ObjectModel.ObservableCollection(Of StatusMessageEventArgs))
            m_StatusMessageList = value
            RaisePropertyChanged("StatusMessageList")
        End Set
    End Property

#End Region

#Region "ShowStatusMessageHistoryControl"

    Public Property ShowStatusMessageHistoryControl() As Boolean
        Get
            Return m_ShowStatusMessageHistoryControl
        End Get
        Set(ByVal value As Boolean)
            m_ShowStatusMessageHistoryControl = value
            RaisePropertyChanged("ShowStatusMessageHistoryControl")
        End Set
    End Property

#End Region

#End Region

#Region "Construction and Initialization"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' The list is created before subscribing, so an incoming message always has somewhere to
        ' go.
        StatusMessageList = New Collections.ObjectModel.ObservableCollection(Of StatusMessageEventArgs)
        ' ThreadOption.UIThread makes additions to the ObservableCollection, and the change events
        ' they raise, happen on the UI thread.
        EventService.GetEvent(Of ShowStatusMessageBoxEvent).Subscribe(AddressOf OnReceiveStatusMessage, ThreadOption.UIThread)
        EventService.GetEvent(Of ClearStatusMessageBoxHistoryEvent).Subscribe(AddressOf OnClearStatusMessageBoxHistory, ThreadOption.UIThread)

    End Sub
    Public Overrides Sub Unload()
        MyBase.Unload()
        ' Stops appending messages once the view model is unloaded.
        EventService.GetEvent(Of ShowStatusMessageBoxEvent).Unsubscribe(AddressOf OnReceiveStatusMessage)
    End Sub

#End Region

#Region "Methods"

    Private Sub OnReceiveStatusMessage(ByVal PassedMessage As StatusMessageEventArgs)
        StatusMessageList.Add(PassedMessage)
        ' Raises a property change for the list in addition to the collection's own change event.
        RaisePropertyChanged("StatusMessageList")
    End Sub

#End Region

#Region "commands"
    Public ReadOnly Property ShowMessageHistoryBoxCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnShowMessageHistoryBoxCommand)
        End Get
    End Property
    Private Sub OnShowMessageHistoryBoxCommand(ByVal Path As Object)
        ' Each invocation flips visibility, and the command parameter is ignored.
        ShowStatusMessageHistoryControl = Not (ShowStatusMessageHistoryControl)
        If (ShowStatusMessageHistoryControl) Then
            'Disable auto log off while viewing the History Control
            EventService.GetEvent(Of AutoLogOffWarningDisplayed).Publish(False)
        Else
            'Enable auto log off
            EventService.GetEvent(Of AutoLogOffWarningClosed).Publish(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The list is emptied in place, so anything holding this collection sees it cleared rather
    ''' than being handed a new instance.
    ''' </summary>
    Private Sub OnClearStatusMessageBoxHistory(ByVal param As Object)
        StatusMessageList.Clear()
    End Sub
#End Region

End Class
