' Builds a printable WPF FlowDocument that summarises one inventory transfer request and sends it
' to a printer. PrintCommand runs OnPrint, which builds the document through LoadFlowDocument only
' if none exists yet. LoadFlowDocument calls SetHeader and then SetOrderItemTable, which both
' write into the shared m_FlowDoc, and then sizes the pages. The request given to the constructor
' must be set before any load, because both builders read it without a null check. CancelCommand
' only hides the popup by clearing ShowPopup.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports Tormevo.Model

Public Class MCHOrderPrintVM
    Inherits ViewModelBase

    Private m_FlowDoc As FlowDocument

    ''' <summary>
    ''' Whether the document has been loaded fully
    ''' </summary>
    Private m_IsLoaded As Boolean
    Private m_IsExpanded As Boolean

    ''' <summary>
    ''' Used only to read printable area sizes in LoadFlowDocument; OnPrint declares its own local
    ''' dialog of the same name, so page size comes from this instance's defaults and not from the
    ''' printer the user picks.
    ''' </summary>
    Private prntDialog As New PrintDialog

    ''' <summary>
    ''' Raised on every IsExpanded assignment, after the PropertyChanged notification, so listeners
    ''' can react without parsing property names.
    ''' </summary>
    Public Event IsExpandedChanged()
    Private m_ShowPopup As Boolean

    Private m_InventoryTransferRequest As InventoryTransferRequest

    Public Property IsExpanded As Boolean
        Get
            Return m_IsExpanded
        End Get
        Set(value As Boolean)
            ' There is no equality check, so setting the same value still raises both
            ' notifications.
            m_IsExpanded = value
            RaisePropertyChanged("IsExpanded")
            RaiseEvent IsExpandedChanged()
        End Set
    End Property

    Public Property IsLoaded As Boolean
        Get
            Return m_IsLoaded
        End Get
        Set(value As Boolean)
            Me.m_IsLoaded = value
            RaisePropertyChanged("IsLoaded")
        End Set
    End Property

    Public Property FlowDoc() As FlowDocument
        Get
            Return m_FlowDoc
        End Get
        Set(ByVal value As FlowDocument)
            m_FlowDoc = value
            RaisePropertyChanged("FlowDoc")
        End Set
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other properties, this setter raises no notification, so bound views do not see a
    ''' replaced request.
    ''' </summary>
    Public Property InventoryTransferRequest As InventoryTransferRequest
        Get
            Return m_InventoryTransferRequest
        End Get
        Set(value As InventoryTransferRequest)
            m_InventoryTransferRequest = value
        End Set
    End Property

    ''' <summary>
    ''' IsExpanded is set last, so its notifications fire after the request and read-only flag are
    ''' already in place.
    ''' </summary>
    Public Sub New(ByVal InventoryTransferRequest As InventoryTransferRequest, Optional ByVal _PageIsReadOnly As Boolean = True)

        Me.InventoryTransferRequest = InventoryTransferRequest

        Me.PageIsReadOnly = _PageIsReadOnly

        Me.IsExpanded = True

    End Sub

    ''' <summary>
    ''' Each read of the property creates a new RelayCommand bound to the same handler.
    ''' </summary>
    Public ReadOnly Property PrintCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPrint)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Builds the document on the first print only. After a confirmed print, it rebuilds the
    ''' document, which replaces the printed instance and raises FlowDoc for binders.
    ''' </summary>
    Private Sub OnPrint(ByVal Param As Object)

        Dim doc As New FlowDocument
        If m_FlowDoc Is Nothing Then
            LoadFlowDocument()
        End If
        doc = m_FlowDoc

        Dim prntDialog As New PrintDialog
        If prntDialog.ShowDialog = True Then
            ' The cast works because FlowDocument implements IDocumentPaginatorSource; the string
            ' is the job description shown in the print queue.
            prntDialog.PrintDocument(DirectCast(doc, IDocumentPaginatorSource).DocumentPaginator, "A Flow Document")

            'reload doc after print!
            LoadFlowDocument()

        Else
            ' If the dialog is cancelled, the existing document is kept as it is, so the next
            ' print reuses it.
            Return
        End If
    End Sub

    Private Sub OnCancel(Obj As Object)
        ShowPopup = False
    End Sub

    ''' <summary>
    ''' Writes the backing field directly rather than the FlowDoc property, so binders get a single
    ''' notification at the end, after content and page sizing are both done.
    ''' </summary>
    Private Sub LoadFlowDocument()

        m_FlowDoc = New FlowDocument

        SetHeader()
        SetOrderItemTable()

        m_FlowDoc.PageHeight = prntDialog.PrintableAreaHeight
        m_FlowDoc.PageWidth = prntDialog.PrintableAreaWidth
        ' The values are left, top, right and bottom in WPF device-independent units of 1/96 inch,
        ' so the top margin is one inch and the other margins are half an inch.
        m_FlowDoc.PagePadding = New Thickness(48, 96, 48, 48)
        m_FlowDoc.ColumnGap = 1
        m_FlowDoc.ColumnRuleWidth = 1
        ' This makes one column span the padded page width. For example, a PageWidth of 816 gives
        ' 816 − 1 − 48 − 48 = 719.
        m_FlowDoc.ColumnWidth = m_FlowDoc.PageWidth - m_FlowDoc.ColumnGap - m_FlowDoc.PagePadding.Left - m_FlowDoc.PagePadding.Right
        ' A comma-separated fallback list: WPF uses the first family that is available.
        m_FlowDoc.FontFamily = New Windows.Media.FontFamily("arial, courier, times")

        RaisePropertyChanged("FlowDoc")
    End Sub

    Private Sub SetHeader()
        Dim oPara As New Paragraph
        ' GetUser may yield Nothing; the requester line then shows "Unknown" instead of a name.
        Dim requestUser As AppUser = AppUser.GetUser(m_InventoryTransferRequest.RequestAppUserID)

        'TITLE
        With oPara
            .FontSize = 18
            .TextAlignment = TextAlignment.Center
            .TextDecorations = TextDecorations.Underline
            .Inlines.Add(New Bold(New Run("MCH Order Summary")))
        End With
        m_FlowDoc.Blocks.Add(oPara)

        'REQUESTED BY
        oPara = New Paragraph
        With oPara
            .FontSize = 12
            .TextAlignment = TextAlignment.Left
            .Inlines.Add(New Run(String.Format("Requested: {0} by {1}",
                                       m_InventoryTransferRequest.RequestDate.ToShortDateString,
                                     If(requestUser IsNot Nothing, requestUser.FirstName & " " & requestUser.LastName, "Unknown"))))
        End With
        m_FlowDoc.Blocks.Add(oPara)

        'SHIPPING TO
        oPara = New Paragraph
        ' Chooses the address from a clinic ID above 0 first and falls back to a local agency ID;
        ' in each case it tries the mailing address before the physical one. If neither ID is
        ' positive, only the warehouse name is printed.
        Dim toWarehouse As Warehouse = Warehouse.GetWarehouse(m_InventoryTransferRequest.ToWarehouseID)
        Dim shipAddress As Address = Nothing
        With oPara
            .FontSize = 12
            .TextAlignment = TextAlignment.Left
            .Inlines.Add(New Run(String.Format("Shipping to: {0}", toWarehouse.Name)))
            If (toWarehouse.ClinicID.HasValue) AndAlso (toWarehouse.ClinicID.Value > 0) Then
                Dim warehouseClinic As Tormevo.Model.Clinic = Tormevo.Model.Clinic.GetClinic(toWarehouse.ClinicID.Value)
                shipAddress = warehouseClinic.CurrentMailingAddress
                If IsNothing(shipAddress) Then
                    shipAddress = warehouseClinic.CurrentPhysicalAddress
                End If
            ElseIf (toWarehouse.LocalAgencyID.HasValue) AndAlso (toWarehouse.LocalAgencyID.Value > 0) Then
                Dim agency As LocalAgency = LocalAgency.GetLocalAgency(toWarehouse.LocalAgencyID.Value)
                shipAddress = agency.MailingAddress.Address
                If IsNothing(shipAddress) Then
                    shipAddress = agency.PhysicalAddress.Address
                End If
            End If
            If Not IsNothing(shipAddress) Then
                .Inlines.Add(New LineBreak)
                .Inlines.Add(New Run(shipAddress.StreetAddress1))
                ' The second street line gets its own line break only when it is non-blank.
                If String.IsNullOrWhiteSpace(shipAddress.StreetAddress2) = False Then
                    .Inlines.Add(New LineBreak)
                    .Inlines.Add(New Run(shipAddress.StreetAddress2))
                End If
                .Inlines.Add(New LineBreak)
                ' Produces text such as "Springfield, IL  62701", with two spaces before the ZIP
                ' code.
                .Inlines.Add(New Run(String.Format("{0}, {1}  {2}", shipAddress.City, shipAddress.State.Abbreviation, shipAddress.ZipCode)))
            End If
        End With
        m_FlowDoc.Blocks.Add(oPara)

        'STATUS
        oPara = New Paragraph
        With oPara
            .FontSize = 12
            .TextAlignment = TextAlignment.Left
            .Inlines.Add(New Run(String.Format("Current status: {0}",
                                       m_InventoryTransferRequest.ctInventoryTransferRequestStatusName)))
        End With
        m_FlowDoc.Blocks.Add(oPara)

        'ADD EMPTY PARAGRAPH
        oPara = New Paragraph
        ' The two empty paragraphs act as vertical spacing between the header and the table.
        m_FlowDoc.Blocks.Add(oPara)
        oPara = New Paragraph
        m_FlowDoc.Blocks.Add(oPara)
    End Sub

    ''' <summary>
    ''' The table is added to the document before it is filled; WPF renders whatever rows the table
    ''' holds when the document is displayed or printed.
    ''' </summary>
    Private Sub SetOrderItemTable()
        Dim oTable As New Table

        Dim numberColumns As Integer = 5

        m_FlowDoc.Blocks.Add(oTable)
        With oTable
            .FontSize = 12
            .TextAlignment = TextAlignment.Left
        End With

        For i As Integer = 0 To numberColumns - 1

            Dim column As New TableColumn
            ' With GridUnitType.Auto, WPF ignores the numeric value and sizes each of the five
            ' columns to its content.
            column.Width = New GridLength(20, GridUnitType.Auto)

            oTable.Columns.Add(column)

        Next i

        oTable.CellSpacing = 0
        ' The header row and every product row all go into RowGroups(0); the second group added
        ' below receives no rows.
        oTable.RowGroups.Add(New TableRowGroup)
        Dim row As New TableRow

        oTable.RowGroups(0).Rows.Add(New TableRow)
        row = oTable.RowGroups(0).Rows(0)
        row.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Inventory Type")))))
        row.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Product Name")))))
        row.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Model")))))
        row.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("# Ordered")))))
        row.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("# Fulfilled/Shipped")))))

        oTable.RowGroups.Add(New TableRowGroup)
        ' Reads the products from the request's Model and loads each product by ProductID when the
        ' Product navigation value is Nothing.
        For Each requestProduct As InventoryTransferRequestProduct In m_InventoryTransferRequest.Model.InventoryTransferRequestProducts
            Dim oRow As New TableRow
            Dim orderProduct As Model.Product = requestProduct.Product
            oRow.FontSize = 10
            If IsNothing(orderProduct) Then
                orderProduct = Model.Product.GetProduct(requestProduct.ProductID)
            End If
            oTable.RowGroups(0).Rows.Add(New TableRow)
            ' Takes the row just appended, which is the last row in the first group.
            oRow = oTable.RowGroups(0).Rows(oTable.RowGroups(0).Rows.Count - 1)
            AddCell(oRow, orderProduct.ProductType.Name)
            AddCell(oRow, orderProduct.Name)
            AddCell(oRow, orderProduct.ManufacturerModel)
            AddCell(oRow, requestProduct.QuantityRequested.ToString)
            Select Case m_InventoryTransferRequest.ctInventoryTransferRequestStatusName
                Case Is = "Request New"
                Case Is = "Request Sent"
                Case Is = "Request Fulfilled"
                Case Is = "Request Closed"
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Wraps the value in a paragraph inside a new cell at font size 10, with border widths of 1,
    ''' 2, 3 and 4 for left, top, right and bottom, and appends the cell to the row.
    ''' </summary>
    Private Sub AddCell(ByRef Row As TableRow, ByVal Value As String)
        Dim Cell As New TableCell(New Paragraph(New Run(Value)))
        Cell.BorderThickness = New Thickness(1, 2, 3, 4)
        Cell.FontSize = 10
        Row.Cells.Add(Cell)

    End Sub

End Class
