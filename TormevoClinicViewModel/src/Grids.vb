' Builds the items for a two-dimensional grid view. A derived class supplies row header values,
' column header values and a value for each row and column pair, and the base turns them into
' positioned items. MatrixItems holds row headers in column 0 and cells at rows and columns
' counted from 1. MatrixHeaderItems holds an empty corner at 0,0 and column headers in row 0. Each
' list is built on first read and then cached, so later changes to the source data are not picked
' up and no change is announced.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Diagnostics.CodeAnalysis

Public MustInherit Class MatrixGridBase(Of TRow, TColumn)

    Inherits ViewModelBase

    Protected MustOverride Function GetColumnHeaderValues() As ObservableCollection(Of TColumn)
    Protected MustOverride Function GetRowHeaderValues() As ObservableCollection(Of TRow)
    Protected MustOverride Function GetCellValue(rowHeaderValue As TRow, columnHeaderValue As TColumn) As Object

    ''' <summary>
    ''' For 2 rows and 3 columns, the first read yields 2 row headers then 6 cells in row-major
    ''' order, 8 items in all. Zero rows gives an empty list.
    ''' </summary>
    Public ReadOnly Property MatrixItems() As ReadOnlyCollection(Of MatrixGridItemBase)
        Get
            If _matrixItems Is Nothing Then
                _matrixItems = New ReadOnlyCollection(Of MatrixGridItemBase)(BuildMatrix)
            End If
            Return _matrixItems
        End Get
    End Property
    Private _matrixItems As ReadOnlyCollection(Of MatrixGridItemBase)

    ''' <summary>
    ''' Built separately from MatrixItems, so GetColumnHeaderValues runs once for each of the two
    ''' properties read. For 3 columns this list has 4 items.
    ''' </summary>
    Public ReadOnly Property MatrixHeaderItems() As ReadOnlyCollection(Of MatrixGridItemBase)
        Get
            If _matrixHeaderItems Is Nothing Then
                _matrixHeaderItems = New ReadOnlyCollection(Of MatrixGridItemBase)(BuildHeaderMatrix)
            End If
            Return _matrixHeaderItems
        End Get
    End Property
    Private _matrixHeaderItems As ReadOnlyCollection(Of MatrixGridItemBase)

    Private Function BuildMatrix() As List(Of MatrixGridItemBase)
        Dim matrixItems As New List(Of MatrixGridItemBase)

        Dim columnHeaderValues As List(Of TColumn) = GetColumnHeaderValues().ToList()
        Dim rowHeaderValues As List(Of TRow) = GetRowHeaderValues().ToList()

        ' Row headers are added first, so all of them come before every cell in the returned list.
        CreateRowHeaders(matrixItems, rowHeaderValues)
        CreateCells(matrixItems, rowHeaderValues, columnHeaderValues)

        Return matrixItems
    End Function

    Private Function BuildHeaderMatrix() As List(Of MatrixGridItemBase)
        Dim matrixItems As New List(Of MatrixGridItemBase)

        Dim columnHeaderValues As List(Of TColumn) = GetColumnHeaderValues().ToList()

        CreateEmptyHeader(matrixItems)
        CreateColumnHeaders(matrixItems, columnHeaderValues)

        Return matrixItems
    End Function
    ''' <summary>
    ''' Fills the corner above the row headers and left of the column headers, so row 0, column 0 is
    ''' occupied.
    ''' </summary>
    Private Sub CreateEmptyHeader(ByVal matrixItems As List(Of MatrixGridItemBase))
        Dim matrixEmpty As New MatrixGridEmptyHeaderItem()
        matrixEmpty.GridRow = 0
        matrixEmpty.GridColumn = 0
        matrixItems.Add(matrixEmpty)
    End Sub

    Private Sub CreateColumnHeaders(ByVal matrixItems As List(Of MatrixGridItemBase), ByVal columnHeaderValues As List(Of TColumn))
        Dim columnHeaderZeroBasedIndex As Integer
        Dim columnHeaderCount As Integer = columnHeaderValues.Count

        ' The index starts at 1 because column 0 belongs to the row headers, and the list is read
        ' at index minus 1.
        For columnHeaderIndex As Integer = 1 To columnHeaderCount
            columnHeaderZeroBasedIndex = (columnHeaderIndex - 1)

            Dim columnHeader As New MatrixGridColumnHeaderItem(columnHeaderValues.Item(columnHeaderZeroBasedIndex))
            columnHeader.GridRow = 0
            columnHeader.GridColumn = columnHeaderIndex

            matrixItems.Add(columnHeader)
        Next columnHeaderIndex
    End Sub

    Private Sub CreateRowHeaders(ByVal matrixItems As List(Of MatrixGridItemBase), ByVal rowHeaderValues As List(Of TRow))
        Dim rowHeaderZeroBasedIndex As Integer
        Dim rowHeaderCount As Integer = rowHeaderValues.Count

        ' Uses the same 1-based placement as the column headers, leaving row 0 to the header row.
        For rowHeaderIndex As Integer = 1 To rowHeaderCount
            rowHeaderZeroBasedIndex = (rowHeaderIndex - 1)

            Dim rowHeader As New MatrixGridRowHeaderItem(rowHeaderValues.Item(rowHeaderZeroBasedIndex))
            rowHeader.GridRow = rowHeaderIndex
            rowHeader.GridColumn = 0

            matrixItems.Add(rowHeader)
        Next rowHeaderIndex
    End Sub

    ''' <summary>
    ''' GetCellValue runs once per pair, with rows outer and columns inner. A 2 by 3 grid calls it
    ''' for row 1 columns 1 to 3, then row 2 columns 1 to 3. With no rows or no columns it is never
    ''' called.
    ''' </summary>
    Private Sub CreateCells(
            ByVal matrixItems As List(Of MatrixGridItemBase),
            ByVal rowHeaderValues As List(Of TRow),
            ByVal columnHeaderValues As List(Of TColumn))

        Dim rowHeaderZeroBasedIndex As Integer
        Dim columnHeaderZeroBasedIndex As Integer

        Dim rowHeaderCount As Integer = rowHeaderValues.Count
        Dim columnHeaderCount As Integer = columnHeaderValues.Count

        For rowHeaderIndex As Integer = 1 To rowHeaderCount
            rowHeaderZeroBasedIndex = (rowHeaderIndex - 1)
            Dim rowHeaderValue As TRow = rowHeaderValues.Item(rowHeaderZeroBasedIndex)

            For columnHeaderIndex As Integer = 1 To columnHeaderCount
                columnHeaderZeroBasedIndex = (columnHeaderIndex - 1)
                Dim columnHeaderValue As TColumn = columnHeaderValues(columnHeaderZeroBasedIndex)

                Dim cellTooltipTextValue As Object = GetCellValue(rowHeaderValue, columnHeaderValue)

                ' The value is stored as Object without conversion, so the view decides how to
                ' show it.
                Dim cell As New MatrixGridCellItem(cellTooltipTextValue)
                cell.GridRow = rowHeaderIndex
                cell.GridColumn = columnHeaderIndex

                matrixItems.Add(cell)

            Next columnHeaderIndex
        Next rowHeaderIndex
    End Sub
End Class

''' <summary>
''' Base of the four item kinds; both position values default to 0 until the builder sets them.
''' </summary>
Public MustInherit Class MatrixGridItemBase
    Inherits ViewModelBase

    Public Property GridRow() As Integer
        Get
            Return m_GridRow
        End Get
        Friend Set(ByVal value As Integer)
            m_GridRow = value
        End Set
    End Property
    Private m_GridRow As Integer

    Public Property GridColumn() As Integer
        Get
            Return m_GridColumn
        End Get
        Friend Set(ByVal value As Integer)
            m_GridColumn = value
        End Set
    End Property
    Private m_GridColumn As Integer

End Class
Public Class MatrixGridRowHeaderItem
    Inherits MatrixGridItemBase

    ''' <summary>
    ''' The header value is held as Object, so a value-type TRow is boxed and the item no longer
    ''' carries the row type.
    ''' </summary>
    <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
    Public Sub New(ByVal rowHeader As Object)
        Me.RowHeader = rowHeader
    End Sub

    Public Property RowHeader() As Object
        Get
            Return m_RowHeader
        End Get
        Private Set(ByVal value As Object)
            m_RowHeader = value
        End Set
    End Property
    Private m_RowHeader As Object

End Class

''' <summary>
''' Carries no data; it only takes position 0,0.
''' </summary>
Public Class MatrixGridEmptyHeaderItem
    Inherits MatrixGridItemBase

    Public Sub New()
    End Sub


End Class
Public Class MatrixGridColumnHeaderItem
    Inherits MatrixGridItemBase

    <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
    Public Sub New(ByVal columnHeader As Object)
        Me.ColumnHeader = columnHeader
    End Sub

    Public Property ColumnHeader() As Object
        Get
            Return m_ColumnHeader
        End Get
        Private Set(ByVal value As Object)
            m_ColumnHeader = value
        End Set
    End Property
    Private m_ColumnHeader As Object

End Class

''' <summary>
''' Value has a private setter, so a cell's content is fixed once the cell is constructed.
''' </summary>
Public Class MatrixGridCellItem
    Inherits MatrixGridItemBase

    <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
    Public Sub New(ByVal value As Object)
        Me.Value = value
    End Sub

    Public Property Value() As Object
        Get
            Return m_Value
        End Get
        Private Set(ByVal value As Object)
            m_Value = value
        End Set
    End Property
    Private m_Value As Object

End Class
