' Splits a lookup list into available and selected collections for a two-list picker. The
' constructor wraps each source lookup, then moves each entry whose ID matches a preselected item
' into the selected list. The add and remove commands move items between the lists and re-sort
' them by DisplayOrder. GetResults unwraps the selected items.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Model


Partial Public Class MultiSelectConfigurationListValueVM : Inherits ViewModelBase

#Region "Constructor"
    Public Sub New(ValueList As IList(Of Model.Lookup.LookupBase), SelectedList As IList(Of Model.Lookup.LookupBase))
        m_AvailableValueList = New ObservableCollection(Of LookupBase)(ValueList.Select(Function(_Item) New LookupBase(_Item)))
        m_SelectedValueList = New ObservableCollection(Of LookupBase)
        For Each SelectedValue In SelectedList
            Dim ID = SelectedValue.ID
            ' If no available item has this ID, or a repeated ID's item was already moved,
            ' FirstOrDefault yields Nothing and AddItem ignores it.
            Dim LookupItem = m_AvailableValueList.Where(Function(Item) Item.ID = ID).FirstOrDefault
            AddItem(LookupItem)
        Next
    End Sub
#End Region

#Region "Property"
    Private m_SelectedValueList As ObservableCollection(Of LookupBase)
    Private m_AvailableValueList As ObservableCollection(Of LookupBase)

    Public ReadOnly Property AvailableItems As ObservableCollection(Of LookupBase)
        Get
            Return m_AvailableValueList
        End Get
    End Property
    Public ReadOnly Property SelectedItems As ObservableCollection(Of LookupBase)
        Get
            Return m_SelectedValueList
        End Get
    End Property
#End Region

#Region "Command"
    Public ReadOnly Property AddItemCommand() As ICommand
        Get
            ' Created on first access and cached, so bindings always get the same command
            ' instance.
            If m_AddCommand Is Nothing Then m_AddCommand = New RelayCommand(AddressOf AddItem)
            Return m_AddCommand
        End Get
    End Property

    Public ReadOnly Property RemoveItemCommand() As ICommand
        Get
            If m_RemoveCommand Is Nothing Then m_RemoveCommand = New RelayCommand(AddressOf RemoveItem)
            Return m_RemoveCommand
        End Get
    End Property

    Public Sub AddItem(ByVal Parameter As Object)

        If Parameter Is Nothing Then Exit Sub

        AvailableItems.Remove(Parameter)
        SelectedItems.Add(Parameter)
        ' Only the receiving list needs re-sorting, because a removal keeps the other list's
        ' order.
        DoSorting(SelectedItems)

    End Sub

    Public Sub RemoveItem(ByVal Parameter As Object)
        If Parameter Is Nothing Then Exit Sub
        AvailableItems.Add(Parameter)
        SelectedItems.Remove(Parameter)
        DoSorting(AvailableItems)
        DoSorting(SelectedItems)
    End Sub

    Public Function GetResults() As List(Of Model.Lookup.LookupBase)
        ' The items come back in the selected list's current DisplayOrder order.
        Return (From Item In m_SelectedValueList Select Item.LookupBaseModel).ToList
    End Function

#End Region

#Region "Helper"
    ''' <summary>
    ''' Refills the same collection rather than replacing it, so views bound to it keep seeing
    ''' changes. OrderBy is stable, so items with equal DisplayOrder keep their relative order.
    ''' </summary>
    Private Sub DoSorting(ByRef List As ObservableCollection(Of LookupBase))
        Dim SortedList = New ObservableCollection(Of LookupBase)(List.OrderBy(Function(_Item) _Item.DisplayOrder))
        List.Clear()
        For Each Item In SortedList
            List.Add(Item)
        Next
    End Sub

#End Region

End Class
