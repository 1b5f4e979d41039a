''' <summary>
''' One outreach campaign opened from the outreach campaign management screen, to view or edit.
''' RefreshResults tells the management screen to search again after a save.
''' </summary>
Public Class OutreachCampaignDetail
    Inherits ViewModelBase

    Public Event RefreshResults()

    Private m_Campaign As Model.OutreachCampaign

    ''' <summary>A new campaign (the campaign management's add opens the view by name).</summary>
    Public Sub New()
        Me.New(Nothing, False)
    End Sub

    ''' <summary>The campaign (a new one when Nothing); IsReadOnly opens it for viewing only.</summary>
    Public Sub New(ByVal Campaign As Model.OutreachCampaign, ByVal IsReadOnly As Boolean)
        m_Campaign = If(Campaign, New Model.OutreachCampaign())
        PageIsReadOnly = IsReadOnly
        MessageBoxVM = New MessageBoxVM
    End Sub

    Public ReadOnly Property Campaign As Model.OutreachCampaign
        Get
            Return m_Campaign
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(x) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>Saves the campaign, has the management screen refresh and goes back to it.</summary>
    Private Sub OnSave(ByVal Param As Object)
        m_Campaign.Save()
        PageIsDirty = False
        RaiseEvent RefreshResults()
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        PageIsDirty = False
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub
End Class
