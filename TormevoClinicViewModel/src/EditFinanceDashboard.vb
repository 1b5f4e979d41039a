' View model for editing the finance dashboard: the order of its groups, their links and group
' deletions. Initialize loads the finance NavDashboardGroup records, renumbers them 1..n, wraps
' each in a DashboardUnit and subscribes this class to each unit's display-order and dirty events.
' Reordering and deletion change display orders in memory only; deleted groups wait in
' m_DeleteDashboardGroups, and dirty state is computed from the units plus that list. Saving
' validates, writes dirty groups and then their links, carries out pending link and group
' deletions, and then rebuilds everything through Initialize.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events

Public Class EditFinanceDashboard
    Inherits ViewModelBase

#Region "Properties"
    ''' <summary>
    ''' Groups removed from DashboardGroups but not yet deleted from the store; a non-empty list
    ''' alone makes PageIsDirty true, and the list is emptied only by a successful save.
    ''' </summary>
    Private Property m_DeleteDashboardGroups As List(Of DashboardUnit) = New List(Of DashboardUnit)
#End Region

#Region "Constructors"
    Sub New()
        Initialize()
        ListenforErrorChanges = True
    End Sub
#End Region

#Region "Initialize"
    ''' <summary>
    ''' Also runs again after each successful save, so it replaces DashboardGroups, the shared
    ''' MessageBoxVM and the selection with fresh objects built from the stored data.
    ''' </summary>
    Public Sub Initialize()
        Dim NavDashboardGroup As New NavDashboardGroup
        Me.HelpLink = Help.Edit_Finance_Dashboard
        m_NavDashboardGroups = NavDashboardGroup.GetAllNavDashboardGroups.ToList()
        ' Keeps only finance groups, sorted by their stored DisplayOrder; the Select returns each
        ' item unchanged.
        m_NavDashboardGroups = m_NavDashboardGroups.Where(
        Function(_Item)
            Return _Item.DashboardTypeID = WorkflowTypeEnum.Finance
        End Function).OrderBy(
        Function(_Item)
            Return _Item.DisplayOrder
        End Function).Select(Function(_Item)
                                 Return _Item
                             End Function).ToList()

        ' Renumbers the sorted groups so their orders run 1..n with no gaps, e.g. stored orders 2,
        ' 5, 9 become 1, 2, 3; UpdateGroupsDisplayOrder and OnDeleteConfirmation shift orders by
        ' one and need this contiguous sequence.
        Dim cnt As Integer = 1
        For Each Item In m_NavDashboardGroups
            Item.DisplayOrder = cnt
            cnt = cnt + 1
        Next

        ' The read-only flag is read once here and passed to each unit when the unit is built.
        Me.PageIsReadOnly = SecurityManager.IsReadOnly(SecurityPermissions.EditFinanceDashboard, False)
        DashboardGroups = New ObservableCollection(Of DashboardUnit)(m_NavDashboardGroups.Select(Function(_NavDashboardGroup) _
                                            New DashboardUnit(_NavDashboardGroup, PageIsReadOnly)).ToList())
        ' Every unit gets the same MessageBoxVM instance.
        MessageBoxVM = New MessageBoxVM()
        For Each Item In m_DashboardGroups
            Item.MessageBoxVM = MessageBoxVM
            AddHandler Item.UpdateGroupDisplayOrder, AddressOf UpdateGroupsDisplayOrder
            AddHandler Item.UpdatePageIsDirty, AddressOf OnUpdatePageIsDirty
        Next
        ' Building an ObservableCollection from a list raises no CollectionChanged, and this
        ' handler is attached only afterwards, so the loop above wires the loaded units and
        ' OnCollectionChanged handles only units added later.
        AddHandler m_DashboardGroups.CollectionChanged, AddressOf OnCollectionChanged
        ' Selects the first finance group, or nothing when there are none.
        SelectedDashboardGroup = DashboardGroups.FirstOrDefault()
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' This collection contains the dashboard information
    ''' </summary>
    Private m_DashboardGroups As ObservableCollection(Of DashboardUnit)
    Public Property DashboardGroups As ObservableCollection(Of DashboardUnit)
        Get
            Return m_DashboardGroups
        End Get
        Set(ByVal value As ObservableCollection(Of DashboardUnit))
            m_DashboardGroups = value
            RaisePropertyChanged("DashboardGroups")
        End Set
    End Property
    ''' <summary>
    ''' The finance groups loaded by Initialize, already renumbered 1..n.
    ''' </summary>
    Private m_NavDashboardGroups As List(Of NavDashboardGroup)
    Private m_HasSelectedDashboardGroup As Boolean
    ''' <summary>
    ''' True while the page is left through the all-navigation links; the page then counts as dirty.
    ''' </summary>
    Private m_FromAllNavigationLink As Boolean
    Public Property HasSelectedDashboardGroup As Boolean
        Get
            Return m_HasSelectedDashboardGroup
        End Get
        Set(ByVal value As Boolean)
            m_HasSelectedDashboardGroup = value
            RaisePropertyChanged("HasSelectedDashboardGroup")
        End Set
    End Property
    'Need to instantiate so the xml designer has properties loaded
    Private m_SelectedDashboardGroup As DashboardUnit
    ''' <summary>
    ''' When nothing is selected, the getter returns a new empty DashboardUnit instead of Nothing,
    ''' so use HasSelectedDashboardGroup to test for a real selection.
    ''' </summary>
    Public Property SelectedDashboardGroup As DashboardUnit
        Get
            If m_SelectedDashboardGroup Is Nothing Then
                Return New DashboardUnit
            Else
                Return m_SelectedDashboardGroup
            End If
        End Get
        Set(ByVal value As DashboardUnit)
            m_SelectedDashboardGroup = value
            If value IsNot Nothing Then
                HasSelectedDashboardGroup = True
            Else
                HasSelectedDashboardGroup = False
            End If
            RaisePropertyChanged("SelectedDashboardGroup")
        End Set
    End Property

    ''' <summary>
    ''' Returns the base errors followed by the errors of each group, in collection order.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim ValidationErrocoll As IEnumerable(Of Tuple(Of String, MessageType)) = MyBase.ValidationErrors

            If DashboardGroups.Count > 0 Then
                For Each item In DashboardGroups
                    ValidationErrocoll = ValidationErrocoll.Concat(item.ValidationErrors)
                Next
            End If

            Return ValidationErrocoll
        End Get
    End Property

    ''' <summary>
    ''' The getter never reads the base value. The result comes only from the groups and the
    ''' pending group deletions unless m_FromAllNavigationLink is set, so setting True changes
    ''' only the base class.
    ''' </summary>
    Overrides Property PageIsDirty As Boolean
        Get
            If m_FromAllNavigationLink = False Then
                Return DashboardGroups.Any(Function(c) c.PageIsDirty) OrElse m_DeleteDashboardGroups.Count > 0
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            ' Setting False also clears every group's flag, so the getter reads False unless group
            ' deletions are pending or m_FromAllNavigationLink is set.
            If value = False Then
                For Each Item In DashboardGroups
                    Item.PageIsDirty = False
                Next
            End If
            MyBase.PageIsDirty = value
            RaisePropertyChanged("PageIsDirty")
        End Set
    End Property
#End Region

#Region "Commands"

    ''' <summary>
    ''' Each read builds a new command; it can run only while the page is not read-only.
    ''' </summary>
    Public ReadOnly Property DeleteDashboardGroupCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteDashboardGroup, Function(a) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveDashboardItems)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Acts only on a valid DashboardUnit; the unit becomes the selection so that
    ''' OnDeleteConfirmation knows which group to remove after the user answers.
    ''' </summary>
    Private Sub OnDeleteDashboardGroup(ByVal param As Object)
        If TypeOf param Is DashboardUnit AndAlso CType(param, DashboardUnit).IsValid Then
            SelectedDashboardGroup = CType(param, DashboardUnit)
            ShowMessageBox(StringTable.Dashboard.InformationMessages.GroupDeleteConfirmation, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnDeleteConfirmation, False)
        End If
    End Sub

    Sub OnDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' Captured before removal, because the groups above this order are shifted down
            ' afterwards.
            Dim OldDisplayOrder As Integer? = SelectedDashboardGroup.DisplayOrder
            m_DeleteDashboardGroups.Add(SelectedDashboardGroup)
            ' Remove raises OnCollectionChanged while SelectedDashboardGroup still refers to the
            ' removed unit, so that unit's validation errors are the ones cleared; the selection
            ' must be cleared only after this line.
            DashboardGroups.Remove(SelectedDashboardGroup)
            SelectedDashboardGroup = Nothing

            ' Closes the gap, e.g. orders 1, 2, 3, 4 with 2 deleted become 1, 2, 3. When the
            ' removed group had no order, the comparison is Nothing and no group moves.
            For Each Itm In m_DashboardGroups
                If Itm.DisplayOrder > OldDisplayOrder Then
                    Itm.NavDashboardGroup.DisplayOrder = Itm.DisplayOrder - 1
                    Itm.RaisePropertyChanged()
                End If
            Next
            ' The setter updates only the base value; the getter reports dirty because
            ' m_DeleteDashboardGroups is now non-empty.
            PageIsDirty = True
        End If
    End Sub

    ''' <summary>
    ''' Only publishes a navigate-back event; unsaved edits stay in memory and are not written.
    ''' </summary>
    Private Sub OnCancel(ByVal e As Object)
        EventAggregatorService.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub OnSaveDashboardItems(ByVal e As Object)
        ' When nothing is dirty, it only reports that no changes were made.
        If PageIsDirty = True Then
            If Validate() Then
                For Each Itm In m_DashboardGroups
                    If Itm.PageIsDirty Then
                        ' The saved object replaces the old one so that its ID, possibly new, is
                        ' used for the links below.
                        Itm.NavDashboardGroup = Itm.NavDashboardGroup.AddOrUpdateNavDashboardGroup()
                    End If
                    For Each Link In Itm.DashboardLinks
                        ' Each link gets its group's ID after the group is saved, so links of a
                        ' newly added group point at the ID it just received.
                        Link.NavDashboardItem.NavDashboardGroupID = Itm.NavDashboardGroup.ID
                        If Link.PageIsDirty Then
                            Link.NavDashboardItem = Link.NavDashboardItem.AddOrUpdateNavDashboardItem()
                        End If
                    Next

                    For Each DeleteLink In Itm.DeleteDashboardLinks
                        ' Only links with a positive ID are deleted from the store; the rest are
                        ' simply dropped when the list is cleared.
                        If DeleteLink.NavDashboardItem.ID > 0 Then
                            DeleteLink.NavDashboardItem.DeleteNavDashboardItem()
                        End If
                    Next
                    Itm.DeleteDashboardLinks.Clear()
                Next

                ' Queued groups are deleted after all remaining groups and links are saved; those
                ' with no positive ID are just discarded.
                For Each Item In m_DeleteDashboardGroups
                    If Item.NavDashboardGroup.ID > 0 Then
                        Item.NavDashboardGroup.DeleteNavDashboardGroup()
                    End If
                Next

                ' The queue is emptied before PageIsDirty is set to False, because the getter
                ' would still report dirty while it holds items.
                m_DeleteDashboardGroups.Clear()
                PageIsDirty = False
                Initialize()
                Dim e1 As New StatusMessageEventArgs(StringTable.Dashboard.InformationMessages.DashboardInformationSaveSuccess, StatusMessageTypeEnum.Informational)
                EventAggregatorService.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(e1)
            End If

        Else
            Dim e1 As StatusMessageEventArgs = New StatusMessageEventArgs(StringTable.Dashboard.InformationMessages.NoChangesMade, StatusMessageTypeEnum.Informational)
            EventAggregatorService.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(e1)
        End If
    End Sub

    ''' <summary>
    ''' Moves SelectedDashboardGroup, not necessarily the unit that raised the event, to
    ''' NewDisplayOrder and shifts the others by one so the orders stay contiguous.
    ''' </summary>
    Private Sub UpdateGroupsDisplayOrder(NewDisplayOrder As Integer)
        ' Clamps to the group count, e.g. a request for 7 with 3 groups becomes 3.
        If m_DashboardGroups.Count < NewDisplayOrder Then
            NewDisplayOrder = m_DashboardGroups.Count
        End If
        Dim Values As List(Of Integer?) = m_DashboardGroups.Where(Function(_Item)
                                                                      Return _Item.DisplayOrder IsNot Nothing
                                                                  End Function).Select(Function(_Item)
                                                                                           Return _Item.DisplayOrder
                                                                                       End Function).ToList()
        Values = Values.OrderBy(Function(_Item)
                                    Return _Item
                                End Function).ToList()
        Dim FirstFree As Integer = 1
        ' A group with no order (for example a new one) first takes the lowest missing order
        ' starting at 1, FirstFree, as its current position. FirstFree starts at 1 and only grows,
        ' so it is never 0.
        If SelectedDashboardGroup.DisplayOrder Is Nothing Then
            For Each Item In Values
                If Item = FirstFree Then
                    FirstFree = FirstFree + 1
                Else
                    Exit For
                End If
            Next

            ' Example: orders 1, 2, 3 plus a new group, with NewDisplayOrder 2: FirstFree is 4, so
            ' the next branch moves 2 and 3 to 3 and 4, and the new group takes 2. Its order is
            ' still Nothing below, so neither later branch matches.
            If FirstFree <> 0 AndAlso FirstFree < NewDisplayOrder Then
                For Each Other In m_DashboardGroups
                    If Other IsNot SelectedDashboardGroup Then
                        If Other.DisplayOrder <= NewDisplayOrder AndAlso Other.DisplayOrder > FirstFree Then
                            Other.NavDashboardGroup.DisplayOrder = Other.DisplayOrder - 1
                            Other.PageIsDirty = True
                            Other.RaisePropertyChanged()
                        End If
                    End If
                Next

            ElseIf FirstFree <> 0 AndAlso FirstFree > NewDisplayOrder Then
                For Each Other In m_DashboardGroups
                    If Other IsNot SelectedDashboardGroup Then
                        If Other.DisplayOrder >= NewDisplayOrder AndAlso Other.DisplayOrder < FirstFree Then
                            Other.NavDashboardGroup.DisplayOrder = Other.DisplayOrder + 1
                            Other.PageIsDirty = True
                            Other.RaisePropertyChanged()
                        End If
                    End If
                Next

            End If
        End If
        ' Moving down, e.g. from 1 to 3: groups at 2 and 3 become 1 and 2. Moving up, e.g. from 4
        ' to 2: groups at 2 and 3 become 3 and 4. Groups with no order compare as Nothing and are
        ' left alone.
        If SelectedDashboardGroup.DisplayOrder < NewDisplayOrder Then
            For Each Other In m_DashboardGroups
                If Other IsNot SelectedDashboardGroup Then
                    If Other.DisplayOrder <= NewDisplayOrder AndAlso Other.DisplayOrder > SelectedDashboardGroup.DisplayOrder Then
                        Other.NavDashboardGroup.DisplayOrder = Other.DisplayOrder - 1
                        Other.PageIsDirty = True
                        Other.RaisePropertyChanged()
                    End If
                End If
            Next
        ElseIf SelectedDashboardGroup.DisplayOrder > NewDisplayOrder Then
            For Each Other In m_DashboardGroups
                If Other IsNot SelectedDashboardGroup Then
                    If Other.DisplayOrder >= NewDisplayOrder AndAlso Other.DisplayOrder < SelectedDashboardGroup.DisplayOrder Then
                        Other.NavDashboardGroup.DisplayOrder = Other.DisplayOrder + 1
                        Other.PageIsDirty = True
                        Other.RaisePropertyChanged()
                    End If
                End If
            Next
        End If
        ' Written last, after the other groups have been shifted against the selected group's old
        ' order.
        SelectedDashboardGroup.NavDashboardGroup.DisplayOrder = NewDisplayOrder
        SelectedDashboardGroup.RaisePropertyChanged()
        RaisePropertyChanged("DashboardGroups")
    End Sub

    ''' <summary>
    ''' Assigning the computed value to itself pushes it into the base class and raises
    ''' PropertyChanged. A computed False means every group is already clean, so the reset in the
    ''' setter changes nothing.
    ''' </summary>
    Private Sub OnUpdatePageIsDirty()
        PageIsDirty = PageIsDirty
    End Sub
#End Region

#Region "Privates"
    Protected Overridable Sub OnCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                For Each NewItem In e.NewItems
                    Dim Itm As DashboardUnit = CType(NewItem, DashboardUnit)
                    ' Added units get type ID 2 on their NavDashboardGroup.
                    Itm.NavDashboardGroup.DashboardTypeID = 2

                    ' Removing the handler first means a unit ends up subscribed once, even if it
                    ' was already wired; RemoveHandler on an unsubscribed delegate does nothing.
                    RemoveHandler Itm.UpdateGroupDisplayOrder, AddressOf UpdateGroupsDisplayOrder
                    AddHandler Itm.UpdateGroupDisplayOrder, AddressOf UpdateGroupsDisplayOrder

                    RemoveHandler Itm.UpdatePageIsDirty, AddressOf OnUpdatePageIsDirty
                    AddHandler Itm.UpdatePageIsDirty, AddressOf OnUpdatePageIsDirty
                Next
            Case NotifyCollectionChangedAction.Remove
                ' Within OnDeleteConfirmation, the selection at this point is still the removed
                ' unit.
                SelectedDashboardGroup.ClearAllValidationErrors()
        End Select
    End Sub

    ''' <summary>
    ''' Stops at the first invalid group and shows the error summary; it hides the summary only when
    ''' every group is valid.
    ''' </summary>
    Private Function Validate() As Boolean
        For Each item In DashboardGroups
            If Not item.IsValid Then
                IsValidationErrorSummaryVisible = True
                Return False
            End If
        Next

        IsValidationErrorSummaryVisible = False
        Return True
    End Function

#End Region
End Class
