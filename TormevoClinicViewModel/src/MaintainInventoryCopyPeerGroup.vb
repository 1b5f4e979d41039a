' Lets the user pick peer groups to copy definitions to. The constructor loads the groups from
' PeerGroup.GetPeerGroupsExcludingMAR, records the current group's ID and name, and fills
' PeerGroups with ID-and-name copies of every other group. The view collects the picks in
' SelectedPeerGroups. Save requires at least one pick, raises OnProcessCopyDefinitions with that
' list and closes the popup, while Cancel only closes it.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class MaintainInventoryCopyPeerGroup : Inherits ViewModelBase

    Dim m_IsValidationActive As Boolean = True

    Private m_ShowPopup As Boolean
    Private m_PeerGroups As ObservableCollection(Of PeerGroup)
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property PeerGroups() As ObservableCollection(Of PeerGroup)
        Get
            Return m_PeerGroups
        End Get
        Set(value As ObservableCollection(Of PeerGroup))
            m_PeerGroups = value
            RaisePropertyChanged("PeerGroups")
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty collection, not Nothing, so Validate sees Count 0 until selections are
    ''' added; the setter raises no notification.
    ''' </summary>
    Private m_SelectedPeerGroups As IList(Of PeerGroup) = New ThreadSafeObservableCollection(Of PeerGroup)()
    Public Property SelectedPeerGroups() As IList(Of PeerGroup)
        Get
            Return m_SelectedPeerGroups
        End Get
        Set(value As IList(Of PeerGroup))
            m_SelectedPeerGroups = value
        End Set
    End Property

    ''' <summary>
    ''' The CurrentpeerGroupID
    ''' </summary>
    Property CurrentPeerGroupID As Integer

    ''' <summary>
    ''' The CurrentPeerGroupName
    ''' </summary>
    Property CurrentPeerGroupName As String

    Public Event OnProcessCopyDefinitions(ByVal SelectedPeerGroups As IList(Of PeerGroup))
    Sub New(_CurrentPeerGroupID As Integer)


        Dim allPeerGroups As New List(Of PeerGroup)
        Dim PeerGroupsList As New ObservableCollection(Of PeerGroup)
        allPeerGroups = PeerGroup.GetPeerGroupsExcludingMAR()
        ' Single throws unless exactly one loaded group has the given ID, so the caller must pass
        ' an ID that is in the loaded list.
        Me.CurrentPeerGroupName = allPeerGroups.Where(Function(_item) _item.ID = _CurrentPeerGroupID).[Single]().Name
        Me.CurrentPeerGroupID = _CurrentPeerGroupID
        For Each p In allPeerGroups
            If Me.CurrentPeerGroupID = p.ID Then
                Continue For
            End If
            ' Only ID and Name are copied into new PeerGroup objects, so selections refer to these
            ' copies rather than to the loaded instances.
            Dim copyPeerGroup = New PeerGroup()
            copyPeerGroup.ID = p.ID
            copyPeerGroup.Name = p.Name
            PeerGroupsList.Add(copyPeerGroup)

        Next
        Me.PeerGroups = PeerGroupsList
    End Sub

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            ' A new RelayCommand is built on each read; Save is disabled while PageIsReadOnly is
            ' True.
            Return New RelayCommand(AddressOf OnSave, Function(param) Not PageIsReadOnly)

        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnSave(o As Object)

        If Validate() = False Then

            Return
        End If

        ' Passes the backing field, which is the same list SelectedPeerGroups returns, so handlers
        ' see the view's current selection.
        RaiseEvent OnProcessCopyDefinitions(m_SelectedPeerGroups)

        ShowPopup = False

    End Sub

    Private Sub OnCancel(Param As Object)
        ShowPopup = False
    End Sub

    Public Function Validate() As Boolean

        ClearAllValidationErrors()
        ' The error and the notification use the key "PeerGroupsList", not "SelectedPeerGroups",
        ' so the view must bind that key to show the message.
        If Me.SelectedPeerGroups Is Nothing OrElse Me.SelectedPeerGroups.Count = 0 Then
            AddValidationError("PeerGroupsList", StringTable.MinimumInventoryDefinition.ValidationErrorMessages.SelectCopyToPeerGroups, MessageType.Erratum)
            RaisePropertyChanged("PeerGroupsList")
        End If

        IsValidationErrorSummaryVisible = Not IsValid

        Return IsValid

    End Function


End Class
