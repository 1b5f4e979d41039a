''' <summary>
''' Lists the possible dual participations of the signed-in agency (pairs of alike participant
''' records) and opens a pair in DualParticipationDetail, which takes the pair from the shared
''' Participant1, Participant2 and IsDualParticipation set here. A pair linked or disassociated there is
''' taken off this list (RemoveSelectedRow).
''' </summary>
Public Class SearchDualParticipation
    Inherits ViewModelBase

    ''' <summary>The first record of the pair being opened in DualParticipationDetail.</summary>
    Public Shared Property Participant1 As Model.DualParticipationDetail
    ''' <summary>The second record of the pair being opened in DualParticipationDetail.</summary>
    Public Shared Property Participant2 As Model.DualParticipationDetail
    ''' <summary>Whether the pair being opened takes part at the same time.</summary>
    Public Shared Property IsDualParticipation As Boolean
    ''' <summary>Set when a family is opened from a pair, so the family's left navigation offers a way back to this search.</summary>
    Public Shared Property AddDualParticipationToLeftNav As Boolean

    Public Sub New()
        Search()
    End Sub

    Private m_Results As New ObservableCollection(Of Model.DualParticipationMatch)
    Public ReadOnly Property Results As ObservableCollection(Of Model.DualParticipationMatch)
        Get
            Return m_Results
        End Get
    End Property

    Private m_SelectedRow As Model.DualParticipationMatch
    Public Property SelectedRow As Model.DualParticipationMatch
        Get
            Return m_SelectedRow
        End Get
        Set(value As Model.DualParticipationMatch)
            m_SelectedRow = value
            RaisePropertyChanged("SelectedRow")
        End Set
    End Property

    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(Sub(x) Search())
        End Get
    End Property

    Public ReadOnly Property OpenCommand As ICommand
        Get
            Return New RelayCommand(Sub(x) OnOpen(), Function(x) SelectedRow IsNot Nothing)
        End Get
    End Property

    ''' <summary>Fills the list with the pairs of the signed-in local agency (all agencies when none is selected).</summary>
    Public Sub Search()
        m_Results.Clear()
        Dim agencyID As Integer = If(Model.AppUser.SelectedLocalAgency Is Nothing, 0, Model.AppUser.SelectedLocalAgency.ID)
        For Each match In Model.DualParticipationDetail.SearchDualParticipations(agencyID)
            m_Results.Add(match)
        Next
        SelectedRow = Nothing
    End Sub

    Private Sub OnOpen()
        Participant1 = SelectedRow.Participant1
        Participant2 = SelectedRow.Participant2
        IsDualParticipation = SelectedRow.IsDualParticipation
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload() With {.View = "DualParticipationDetail", .ViewModel = New DualParticipationDetail()})
    End Sub

    ''' <summary>Takes the selected pair off the list (it was linked or disassociated).</summary>
    Public Sub RemoveSelectedRow()
        If SelectedRow IsNot Nothing Then
            m_Results.Remove(SelectedRow)
            SelectedRow = Nothing
        End If
    End Sub

End Class
