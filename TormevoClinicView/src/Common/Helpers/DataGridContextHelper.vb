''' <summary>
''' Gives every DataGrid column the DataContext of its grid. Columns are not part of the visual or
''' logical tree, so without this a binding on a column (Visibility="{Binding IsArchivedColumnVisible, ...}",
''' Header, Width) finds no source; with it, the column visibility the view models decide (from the
''' configuration and the user's choices) reaches the columns.
''' InitiateDataGridColumnVisibilityHelper runs once at start-up, before any DataGrid is created: it makes
''' DataContext an inherited property of DataGridColumn and registers, for the DataGrid class, a handler of
''' DataContext changes and of Loaded that hands the grid's DataContext to each of its columns.
''' </summary>
Public NotInheritable Class DataGridContextHelper

    Private Shared ReadOnly m_SyncLock As New Object
    Private Shared m_Initiated As Boolean

    Private Sub New()
    End Sub

    Public Shared Sub InitiateDataGridColumnVisibilityHelper()
        SyncLock m_SyncLock
            If m_Initiated Then Return
            m_Initiated = True
        End SyncLock

        ' A DataContext of its own on every column, inherited like the elements' one.
        FrameworkElement.DataContextProperty.AddOwner(GetType(DataGridColumn), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.Inherits))

        ' Class handlers of the DataGrid: a new DataContext, and a grid loaded with its columns, reach the columns.
        FrameworkElement.DataContextProperty.OverrideMetadata(GetType(DataGrid), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.Inherits, AddressOf OnDataGridDataContextChanged))
        EventManager.RegisterClassHandler(GetType(DataGrid), FrameworkElement.LoadedEvent, New RoutedEventHandler(AddressOf OnDataGridLoaded))
    End Sub

    Private Shared Sub OnDataGridDataContextChanged(Sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Grid = TryCast(Sender, DataGrid)
        If Grid IsNot Nothing Then SetColumnsDataContext(Grid, e.NewValue)
    End Sub

    Private Shared Sub OnDataGridLoaded(Sender As Object, e As RoutedEventArgs)
        Dim Grid = TryCast(Sender, DataGrid)
        If Grid IsNot Nothing Then SetColumnsDataContext(Grid, Grid.DataContext)
    End Sub

    Private Shared Sub SetColumnsDataContext(Grid As DataGrid, DataContext As Object)
        For Each Column As DataGridColumn In Grid.Columns
            Column.SetValue(FrameworkElement.DataContextProperty, DataContext)
        Next
    End Sub

End Class
