' Edits the main dashboard's navigation groups in memory and writes them to the store only on
' save. Initialize loads the stored groups and wraps each in a DashboardUnit. It wires each unit's
' reorder and dirty events back to this view model. Adding links, deleting groups and reordering
' then change only those wrappers and the pending-deletion list. Saving validates every group,
' stores dirty groups before their links so each link can take its group's ID, runs the queued
' deletions and then calls Initialize again to reload from the store.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Events
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows
Imports System.Windows.Input

Public Class EditDashboard
    Inherits ViewModelBase

    ''' <summary>
    ''' Reassigned on every Initialize, so a reference taken before a save points at the old
    ''' collection afterwards.
    ''' </summary>
    Private m_DashboardGroups As ObservableCollection(Of DashboardUnit)
    Private m_HasSelectedDashboardGroup As Boolean
    Private m_SelectedDashboardGroup As DashboardUnit
    ''' <summary>
    ''' Stored groups of dashboard type 1, renumbered 1 to n; used only to build DashboardGroups.
    ''' </summary>
    Private m_NavDashboardGroups As List(Of NavDashboardGroup)
    ''' <summary>
    ''' Groups taken off the page but not yet deleted from the store; a non-empty list alone makes
    ''' the page dirty, and save empties it.
    ''' </summary>
    Private Property m_DeleteDashboardGroups As New List(Of DashboardUnit)
    Private m_EditDashboardLink As EditDashboardLink

    ''' <summary>
    ''' Initialize runs before error listening is switched on.
    ''' </summary>
    Public Sub New()
        Me.Initialize()
        Me.ListenforErrorChanges = True
    End Sub

    Public Sub Initialize()
        Dim NavDashboardGroupModel As New NavDashboardGroup
        HelpLink = Help.Edit_Main_Dashboard

        m_NavDashboardGroups = NavDashboardGroupModel.GetAllNavDashboardGroups().ToList
        m_NavDashboardGroups = m_NavDashboardGroups.Where(Function(_Item) _Item.DashboardTypeID = 1).OrderBy(Function(_Item) _Item.DisplayOrder).Select(Function(_Item) _Item).ToList

        ' Renumbers the sorted groups 1 to n in memory, so gaps or repeats in the stored values do
        ' not reach the reordering logic; stored orders 2, 5, 5 become 1, 2, 3, with ties kept in
        ' load order. Nothing here marks the groups dirty.
        Dim x As Integer = 1
        For Each dbGroup In m_NavDashboardGroups
            dbGroup.DisplayOrder = x
            x = x + 1
        Next

        PageIsReadOnly = SecurityManager.IsReadOnly(FeatureIdEnum.EditMainDashboard, False)

        ' Each wrapper receives the read-only flag, so PageIsReadOnly must be set before this
        ' line.
        DashboardGroups = New ObservableCollection(Of DashboardUnit)((From _NavDashboardGroup In m_NavDashboardGroups
                                                                     Select New DashboardUnit(_NavDashboardGroup, Me.PageIsReadOnly)).ToList)

        ' One message box view model is shared by the page and every group, so all their dialogs
        ' go through the same instance.
        Dim M = New MessageBoxVM
        Me.MessageBoxVM = M
        For Each _Item In m_DashboardGroups
            _Item.MessageBoxVM = M
            AddHandler _Item.UpdateGroupDisplayOrder, AddressOf UpdateGroupsDisplayOrder
            AddHandler _Item.UpdatePageIsDirty, AddressOf OnUpdatePageIsDirty
        Next

        ' Subscribed after loading, so the initial items never pass through OnCollectionChanged;
        ' groups added later are wired there.
        AddHandler m_DashboardGroups.CollectionChanged, AddressOf OnCollectionChanged

        ' With no groups this is Nothing, which leaves HasSelectedDashboardGroup false.
        Me.SelectedDashboardGroup = DashboardGroups.FirstOrDefault()
    End Sub

    Public Property DashboardGroups As ObservableCollection(Of DashboardUnit)
        Get
            Return m_DashboardGroups
        End Get
        Set(value As ObservableCollection(Of DashboardUnit))
            m_DashboardGroups = value
            Me.RaisePropertyChanged(("DashboardGroups"))
        End Set
    End Property

    Public Property HasSelectedDashboardGroup As Boolean
        Get
            Return m_HasSelectedDashboardGroup
        End Get
        Set(value As Boolean)
            m_HasSelectedDashboardGroup = value
            Me.RaisePropertyChanged(("HasSelectedDashboardGroup"))
        End Set
    End Property

    Public Property SelectedDashboardGroup As DashboardUnit
        Get
            ' Never returns Nothing: with no selection it hands back a fresh empty DashboardUnit.
            ' Callers must check HasSelectedDashboardGroup rather than nullness, and any change
            ' made to that placeholder is lost.
            Return If(m_SelectedDashboardGroup Is Nothing, New DashboardUnit(), m_SelectedDashboardGroup)
        End Get
        Set(value As DashboardUnit)
            m_SelectedDashboardGroup = value
            If value Is Nothing Then
                Me.HasSelectedDashboardGroup = False
            Else
                Me.HasSelectedDashboardGroup = True
            End If
            Me.RaisePropertyChanged(("SelectedDashboardGroup"))
        End Set
    End Property

    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            Dim _ValidationErrors = MyBase.ValidationErrors

            ' The page's own errors come first, followed by each group's, combined lazily with
            ' Concat.
            If DashboardGroups.Count > 0 Then
                For Each _DashboardGroup In DashboardGroups
                    _ValidationErrors = _ValidationErrors.Concat(_DashboardGroup.ValidationErrors)
                Next
            End If

            Return _ValidationErrors
        End Get
    End Property

    ''' <summary>
    ''' The dirty state is derived from the groups and the pending group deletions, not stored.
    ''' The base value set below is never read back here.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            ' When editable, the page is dirty if any group reports dirty or any group deletion is
            ' queued; a read-only page always reports True.
            If m_PageIsReadOnly = False Then
                Return DashboardGroups.Any(Function(c) c.PageIsDirty) OrElse m_DeleteDashboardGroups.Count > 0
            Else
                Return True
            End If
        End Get
        Set(value As Boolean)
            ' Setting False clears every group's flag but not the deletion list, which save
            ' empties itself beforehand. Setting True changes no group, so the getter still
            ' decides the value and the setter mainly raises PropertyChanged.
            If value = False Then
                For Each x In DashboardGroups
                    x.PageIsDirty = False
                Next
            End If
            MyBase.PageIsDirty = value
            Me.RaisePropertyChanged(("PageIsDirty"))
        End Set
    End Property

    Public ReadOnly Property DeleteDashboardGroupCommand As ICommand
        Get
            ' A new RelayCommand is built on every read; its can-execute check reads
            ' PageIsReadOnly each time.
            Return New RelayCommand(AddressOf OnDeleteDashboardGroup, Function() Not Me.PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveDashboardItems)
        End Get
    End Property

    ''' <summary>The add dashboard link popup, once Add link has opened it.</summary>
    Public Property EditDashboardLink As EditDashboardLink
        Get
            Return m_EditDashboardLink
        End Get
        Set(value As EditDashboardLink)
            m_EditDashboardLink = value
            Me.RaisePropertyChanged("EditDashboardLink")
        End Set
    End Property

    ''' <summary>Adds a link to the selected group through the EditDashboardLink popup.</summary>
    Public ReadOnly Property AddDashboardLinkCommand As ICommand
        Get
            ' Enabled only with a real selection, so a saved link never lands on the placeholder
            ' group that SelectedDashboardGroup returns when nothing is selected.
            Return New RelayCommand(AddressOf OnAddDashboardLink, Function() HasSelectedDashboardGroup AndAlso Not Me.PageIsReadOnly)
        End Get
    End Property

    Private Sub OnAddDashboardLink(param As Object)
        ' A fresh popup each time; the save handler is attached to that instance only.
        EditDashboardLink = New EditDashboardLink With {.PageTitle = StringTable.Dashboard.InformationMessages.AddDashboardLink, .MessageBoxVM = Me.MessageBoxVM, .ShowPopup = True}
        AddHandler EditDashboardLink.SaveButtonPressed, AddressOf OnDashboardLinkSaved
    End Sub

    ''' <summary>The new link joins the selected group; it is stored with the group on save.</summary>
    Private Sub OnDashboardLinkSaved()
        Dim _Link = EditDashboardLink
        ' A missing display order becomes 0, and a missing permission view model leaves
        ' AppPermission Nothing. The item has no group ID until save stamps one.
        Dim _Item As New NavDashboardItem With {.Title = _Link.Description, .DisplayOrder = _Link.DisplayOrder.GetValueOrDefault(), .Tooltip = _Link.ToolTip,
            .IsExternalCommand = _Link.IsExternalNavCommand, .ExternalNavCommand = _Link.ExternalNavCommand,
            .AppPermission = If(_Link.AppPermissionVM Is Nothing, Nothing, _Link.AppPermissionVM.AppPermission)}
        SelectedDashboardGroup.DashboardLinks.Add(New DashboardItem(_Item) With {.PageIsDirty = True})
        SelectedDashboardGroup.PageIsDirty = True
        ' Assigning True raises PropertyChanged, so bindings to the dirty state refresh.
        Me.PageIsDirty = True
    End Sub

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    Private Sub OnDeleteDashboardGroup(param As Object)
        ' Only a valid DashboardUnit proceeds; any other parameter does nothing and shows nothing.
        If TypeOf param Is DashboardUnit Then
            If CType(param, DashboardUnit).IsValid Then
                ' Selecting the group is how OnDeleteConfirmation later knows which group to
                ' delete.
                SelectedDashboardGroup = param
                ShowMessageBox(StringTable.Dashboard.InformationMessages.GroupDeleteConfirmation, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnDeleteConfirmation, False)
            End If
        End If
    End Sub

    Public Sub OnDeleteConfirmation(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' Captured first because the selection is cleared below.
            Dim DeletedGroupDisplayOrder = SelectedDashboardGroup.DisplayOrder
            ' Queued rather than deleted: the store changes only on save, and a group whose ID is
            ' 0 is then simply dropped.
            m_DeleteDashboardGroups.Add(SelectedDashboardGroup)
            ' Removal fires OnCollectionChanged while this group is still selected, so its
            ' validation errors are cleared there.
            DashboardGroups.Remove(SelectedDashboardGroup)
            SelectedDashboardGroup = Nothing
            ' Closes the gap left by the deleted group. With orders 1, 2, 3, 4 and group 2
            ' deleted, groups 3 and 4 become 2 and 3, each marked dirty so save writes its new
            ' order.
            For Each _DashboardGroup In m_DashboardGroups
                If _DashboardGroup.DisplayOrder > DeletedGroupDisplayOrder Then
                    _DashboardGroup.NavDashboardGroup.DisplayOrder = _DashboardGroup.DisplayOrder - 1
                    _DashboardGroup.PageIsDirty = True
                    _DashboardGroup.RaisePropertyChanged()
                End If
            Next
            PageIsDirty = True
        End If
    End Sub

    Private Sub OnCancel(e As Object)
        ' Navigates back without saving or reverting; the edits remain only in this instance.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub OnSaveDashboardItems(e As Object)
        ' A clean page shows only the no-changes message.
        If PageIsDirty Then
            ' On failure Validate shows the error summary and nothing is written.
            If Validate() Then
                For Each _Group In m_DashboardGroups
                    If _Group.PageIsDirty Then
                        ' The returned group replaces the old one, so a newly created group
                        ' carries its store ID before its links are stamped below.
                        _Group.NavDashboardGroup = _Group.NavDashboardGroup.AddOrUpdateNavDashboardGroup()
                    End If
                    For Each _Link In _Group.DashboardLinks
                        ' Every link gets the group's ID in memory, but only dirty links are
                        ' written.
                        _Link.NavDashboardItem.NavDashboardGroupID = _Group.NavDashboardGroup.ID
                        If _Link.PageIsDirty Then
                            _Link.NavDashboardItem = _Link.NavDashboardItem.AddOrUpdateNavDashboardItem
                        End If
                    Next

                    For Each _Item In _Group.DeleteDashboardLinks
                        ' Links with ID 0 never reached the store, so they are dropped when the
                        ' list is cleared.
                        If _Item.NavDashboardItem.ID > 0 Then
                            _Item.NavDashboardItem.DeleteNavDashboardItem()
                        End If
                    Next
                    _Group.DeleteDashboardLinks.Clear()
                Next

                ' Group deletions run only after all group and link updates.
                For Each _Item In m_DeleteDashboardGroups
                    If _Item.NavDashboardGroup.ID > 0 Then
                        _Item.NavDashboardGroup.DeleteNavDashboardGroup()
                    End If
                Next
                m_DeleteDashboardGroups.Clear()

                ' Clears each group's dirty flag before the reload. The deletion list is already
                ' empty, so the getter reports False.
                PageIsDirty = False ' Need this to refresh the pageIsDirty property, so we capture the property change. 

                ' Reloads from the store, replacing the collection, the wrappers and the
                ' selection.
                Me.Initialize()

                Dim SuccessArgs = New StatusMessageEventArgs(StringTable.Dashboard.InformationMessages.DashboardInformationSaveSuccess, StatusMessageTypeEnum.Informational)
                EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(SuccessArgs)
            End If
        Else
            Dim e1 = New StatusMessageEventArgs(StringTable.Dashboard.InformationMessages.NoChangesMade, StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(e1)
        End If

    End Sub

    ''' <summary>
    ''' Moves the selected group to NewDisplayOrder and shifts its neighbours so the orders stay 1
    ''' to n without repeats. It acts on SelectedDashboardGroup, not on the unit that raised the
    ''' event, so that group must be the selected one. An order above the group count is clamped: 9
    ''' with five groups becomes 5.
    ''' </summary>
    Private Sub UpdateGroupsDisplayOrder(NewDisplayOrder As Integer)
        If m_DashboardGroups.Count < NewDisplayOrder Then
            NewDisplayOrder = m_DashboardGroups.Count
        End If
        Dim displayOrders = (From i In m_DashboardGroups Where i.DisplayOrder IsNot Nothing Select i.DisplayOrder).ToList
        displayOrders = (From i In displayOrders Order By i Select i).ToList
        Dim FirstFree As Integer = 1

        ' A group with no order yet is treated as filling the first gap. With orders 1, 2, 4,
        ' FirstFree ends at 3.
        If SelectedDashboardGroup.DisplayOrder Is Nothing Then

            For Each i In displayOrders
                If i = FirstFree Then
                    FirstFree = FirstFree + 1
                Else
                    Exit For
                End If
            Next
            ' Example: orders 1, 2, 4, 5 and a new group asking for 4 give FirstFree 3. The group
            ' at 4 moves to 3 and the new group takes 4.
            If FirstFree <> 0 AndAlso FirstFree < NewDisplayOrder Then  'there is a gap in display order because the item was deleted. add the new dashboard in the gap.
                For Each _Dashboard In m_DashboardGroups
                    If _Dashboard IsNot SelectedDashboardGroup Then
                        ' Shifts the groups in (FirstFree, NewDisplayOrder] down by one to fill the
                        ' gap.
                        If _Dashboard.DisplayOrder <= NewDisplayOrder Then
                            If _Dashboard.DisplayOrder > FirstFree Then
                                _Dashboard.NavDashboardGroup.DisplayOrder = _Dashboard.DisplayOrder - 1
                                _Dashboard.PageIsDirty = True
                                _Dashboard.RaisePropertyChanged()
                            End If
                        End If
                    End If
                Next
            ElseIf FirstFree <> 0 AndAlso FirstFree > NewDisplayOrder Then
                ' Example: orders 1, 2, 3 and a new group asking for 2 give FirstFree 4. Groups 2
                ' and 3 move to 3 and 4 and the new group takes 2.
                For Each _Dashboard In m_DashboardGroups
                    If _Dashboard IsNot SelectedDashboardGroup Then
                        ' Shifts the groups in [NewDisplayOrder, FirstFree) up by one to make room.
                        If _Dashboard.DisplayOrder >= NewDisplayOrder Then
                            If _Dashboard.DisplayOrder < FirstFree Then
                                _Dashboard.NavDashboardGroup.DisplayOrder = _Dashboard.DisplayOrder + 1
                                _Dashboard.PageIsDirty = True
                                _Dashboard.RaisePropertyChanged()
                            End If
                        End If

                    End If
                Next
            End If
        End If

        ' For a group that already has an order: moving it from 2 to 4 among 1 to 5 pulls groups 3
        ' and 4 back to 2 and 3. Moving it from 4 to 2 pushes groups 2 and 3 on to 3 and 4.
        If SelectedDashboardGroup.DisplayOrder < NewDisplayOrder Then
            For Each _Dashboard In m_DashboardGroups
                If _Dashboard IsNot SelectedDashboardGroup Then
                    If _Dashboard.DisplayOrder <= NewDisplayOrder Then
                        If _Dashboard.DisplayOrder > SelectedDashboardGroup.DisplayOrder Then
                            _Dashboard.NavDashboardGroup.DisplayOrder = _Dashboard.DisplayOrder - 1
                            _Dashboard.PageIsDirty = True
                            _Dashboard.RaisePropertyChanged()
                        End If

                    End If
                End If
            Next
        Else
            If SelectedDashboardGroup.DisplayOrder > NewDisplayOrder Then
                For Each _Dashboard In m_DashboardGroups
                    If _Dashboard IsNot SelectedDashboardGroup Then
                        If _Dashboard.DisplayOrder >= NewDisplayOrder Then

                            If _Dashboard.DisplayOrder < SelectedDashboardGroup.DisplayOrder Then
                                _Dashboard.NavDashboardGroup.DisplayOrder = _Dashboard.DisplayOrder + 1
                                _Dashboard.PageIsDirty = True
                                _Dashboard.RaisePropertyChanged()
                            End If
                        End If

                    End If
                Next
            End If
        End If


        ' Only the shifted neighbours are marked dirty above; this method does not set the moved
        ' group's own dirty flag.
        SelectedDashboardGroup.NavDashboardGroup.DisplayOrder = NewDisplayOrder
        SelectedDashboardGroup.RaisePropertyChanged()
        Me.RaisePropertyChanged(("DashboardGroups"))
    End Sub

    Private Sub OnUpdatePageIsDirty()
        ' Assigning the computed value to itself runs the setter, which raises PropertyChanged so
        ' bindings re-read the derived flag. When the value is False it also clears the groups'
        ' flags, which are already clear then.
        Me.PageIsDirty = Me.PageIsDirty
    End Sub

    ''' <summary>
    ''' Added groups are forced to type 1 so they pass Initialize's filter after a save. Removing
    ''' each handler before adding it keeps a re-added group from subscribing twice.
    ''' </summary>
    Protected Overridable Sub OnCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                For Each dbu In e.NewItems
                    CType(dbu, DashboardUnit).NavDashboardGroup.DashboardTypeID = 1
                    RemoveHandler CType(dbu, DashboardUnit).UpdateGroupDisplayOrder, AddressOf UpdateGroupsDisplayOrder
                    AddHandler CType(dbu, DashboardUnit).UpdateGroupDisplayOrder, AddressOf UpdateGroupsDisplayOrder
                    RemoveHandler CType(dbu, DashboardUnit).UpdatePageIsDirty, AddressOf OnUpdatePageIsDirty
                    AddHandler CType(dbu, DashboardUnit).UpdatePageIsDirty, AddressOf OnUpdatePageIsDirty

                Next
            Case NotifyCollectionChangedAction.Remove

                ' Clears the errors of the selected group; during a deletion that is still the
                ' group being removed.
                SelectedDashboardGroup.ClearAllValidationErrors()
        End Select


    End Sub

    ''' <summary>
    ''' Stops at the first invalid group; the visibility of the error summary always matches the
    ''' result.
    ''' </summary>
    Private Function Validate() As Boolean

        For Each _Item In DashboardGroups
            If _Item.IsValid = False Then
                Me.IsValidationErrorSummaryVisible = True
                Return False
            End If
        Next
        Me.IsValidationErrorSummaryVisible = False
        Return True

    End Function

End Class
