' Lays out mailing labels as a PDF table on a US Letter page and keeps the finished PDF bytes in
' memory. The constructors store the label geometry and the records, then call Initialize.
' Initialize opens an iTextSharp document on a MemoryStream and builds a table whose columns
' alternate margin, label and gap widths. It pads the start with blank labels and hands each
' record's text from GetLabelText to AppendPostnet. The Add overloads share m_Counter to put a
' left margin cell before the first label of a row, a gap after each label and a right margin
' after the last one. Finish completes the last row, writes the table and closes the document
' before the bytes are read.
#Region "Imports"

Imports System.IO
Imports System.IO.IsolatedStorage


Imports iTextSharp.text
Imports iTextSharp.text.pdf


Imports Tormevo.Framework
Imports Tormevo.Model

#End Region

Public Class PDFLabels

    Inherits ViewModelBase

    Private m_MailingLabels As List(Of MailingLabel)
    Private m_LabelType As LabelType
    ''' <summary>
    ''' These are the label height, label width, side margin, top/bottom margin and gap between
    ''' labels, in PDF points. The long constructor multiplies its inch arguments by 72, so a 2.625
    ''' inch width becomes 189 points. The short constructor leaves them at zero.
    ''' </summary>
    Private H, W, LRM, TBM, GAP As Single
    Private DOC_FONT As New Font(iTextSharp.text.Font.COURIER, 10, iTextSharp.text.Font.NORMAL)
    ''' <summary>
    ''' This is the 1-based position of the first real label. Position n means n - 1 blank labels
    ''' are placed first.
    ''' </summary>
    Private m_StartLabel As Integer = 0
    ''' <summary>
    ''' This is the number of labels per row. It is kept as Single but compared with the Integer
    ''' m_Counter and truncated with CInt when the columns are sized.
    ''' </summary>
    Private m_Across As Single = 0
    Private m_Down As Single = 0
    Private m_HowMany As Integer = 0
    Private m_Rows As Integer = 0
    Private m_StatusGood As Boolean = False
    Private m_StatusMessage As String

    Private PDF As String = "MailingLabels.pdf"
    Private m_PDFFileBytes() As Byte

    ''' <summary>
    ''' This counts the labels placed in the current row. It goes back to 0 when it reaches
    ''' m_Across, which tells the next Add to open a new row with a left margin cell.
    ''' </summary>
    Private m_Counter As Integer = 0
    ''' <summary>
    ''' These are the column widths in points, 2 * labels across + 1 entries, ordered margin, label,
    ''' gap, label, ..., label, margin.
    ''' </summary>
    Private m_Cols() As Single
    Private m_NewLine As String = Environment.NewLine

    Private m_document As New Document(PageSize.LETTER)
    Private m_ColumnText As ColumnText
    Private m_PDFContentByte As PdfContentByte
    Private m_PDFWriter As PdfWriter
    Private m_PDFTable As PdfPTable
    Private m_VAlignment As Integer = PdfPCell.ALIGN_MIDDLE
    Private m_HAlignment As Integer = PdfPCell.ALIGN_LEFT

    Private m_NoCellWrap As Boolean = True
    Private m_CellLeftPadding As Single = 8

#Region "Properites"

Public Property StatusGood() As Boolean
    Get
        Return m_StatusGood
    End Get
    Set(ByVal value As Boolean)
        m_StatusGood = value
    End Set
End Property

Public Property NoWrap() As Boolean
    Get
        Return m_NoCellWrap
    End Get
    Set(ByVal value As Boolean)
        m_NoCellWrap = value
    End Set
End Property

Public Property CellLeftPad() As Single
    Get
        Return m_CellLeftPadding
    End Get
    Set(ByVal value As Single)
        m_CellLeftPadding = value
    End Set
End Property

Public Property StartLabel() As Integer
    Get
        Return m_StartLabel
    End Get
    Set(ByVal value As Integer)

        ' Values of 1 or less are ignored and not even stored. A larger value records the position
        ' and at once adds value - 1 blank labels, so 4 adds three.
        If value > 1 Then
            m_StartLabel = value
            For x = 1 To value - 1
                Add(" ")
            Next
        End If

    End Set
End Property

Public Property Font() As Font
    Get
        Return DOC_FONT
    End Get
    Set(ByVal value As Font)
        DOC_FONT = value
    End Set
End Property

Public Property AcrossCount() As Single
    Get
        Return m_Across
    End Get
    Set(ByVal value As Single)
        m_Across = value
    End Set
End Property

Public Property DownCount() As Single
    Get
        Return m_Down
    End Get
    Set(ByVal value As Single)
        m_Down = value
    End Set
End Property

Public ReadOnly Property PDFFileBytes() As Byte()
    Get
        ' This is filled at the end of construction from the MemoryStream, after Finish has closed
        ' the document. It stays Nothing when the label list is empty.
        Return m_PDFFileBytes
    End Get
End Property

#End Region

    Public Sub New(ByVal StartLabel As Integer, ByVal MailingLabels As List(Of MailingLabel), ByVal LabelType As LabelType, ByVal file As String)

        m_MailingLabels = MailingLabels
        m_LabelType = LabelType
        m_StartLabel = StartLabel
        PDF = file

        Initialize()

    End Sub

    Public Sub New(ByVal StartLabel As Integer, ByVal LabelType As LabelType, ByVal LabelsAcross As Integer, ByVal LabelsDown As Integer, ByVal H As Single, ByVal W As Single, ByVal LRM As Single, ByVal TBM As Single, ByVal GAP As Single, ByVal MailingLabels As List(Of MailingLabel), ByVal file As String)

        m_MailingLabels = MailingLabels
        m_LabelType = LabelType
        m_StartLabel = StartLabel
        m_Across = LabelsAcross
        m_Down = LabelsDown

        ' Multiplying by 72 turns inches into PDF points.
        Me.H = H * 72
        Me.W = W * 72
        Me.LRM = LRM * 72
        Me.TBM = TBM * 72
        Me.GAP = GAP * 72

        PDF = file

        Initialize()

    End Sub

    ''' <summary>
    ''' Places one caller-made cell as a label. The label cell gets the configured padding, wrap and
    ''' alignment directly, while the spacer cells go through FormatCell, so the label-type rules
    ''' apply only to the spacers.
    ''' </summary>
    Public Sub Add(ByVal cell As PdfPCell)
        ' Return labels switch to 8-point Courier on every call, replacing any font set through
        ' the Font property.
        If m_LabelType = LabelType.ReturnLabel Then
            DOC_FONT = New Font(iTextSharp.text.Font.COURIER, 8, iTextSharp.text.Font.NORMAL)
        End If
        cell.FixedHeight = H
        cell.NoWrap = Me.m_NoCellWrap
        cell.PaddingLeft = Me.m_CellLeftPadding
        cell.VerticalAlignment = Me.m_VAlignment
        cell.HorizontalAlignment = Me.m_HAlignment

        Dim c As New PdfPCell(New Phrase(String.Empty, DOC_FONT))
        c.FixedHeight = H
        c.Border = PdfPCell.NO_BORDER


        ' For the first label of a row, the left margin spacer goes in front.
        If m_Counter = 0 Then
            FormatCell(c)
            Me.m_PDFTable.AddCell(c)
        End If

        m_HowMany += 1
        m_Counter += 1
        Me.m_PDFTable.AddCell(cell)

        ' Each label is followed by exactly one spacer: the right margin after the last label of
        ' the row, a gap otherwise. A row of A labels therefore fills all 2A + 1 columns.
        If m_Counter = m_Across Then

            FormatCell(c)
            Me.m_PDFTable.AddCell(c)

            m_Counter = 0
        Else

            FormatCell(c)
            Me.m_PDFTable.AddCell(c)

        End If

    End Sub

    ''' <summary>
    ''' Uses the same row logic as the cell overload, but each spacer is wrapped in a one-column
    ''' table whose TotalWidth is set to LRM or GAP.
    ''' </summary>
    Public Sub Add(ByVal nt As PdfPTable)
        If m_LabelType = LabelType.ReturnLabel Then
            DOC_FONT = New Font(iTextSharp.text.Font.COURIER, 8, iTextSharp.text.Font.NORMAL)
        End If

        Dim c As New PdfPCell(New Phrase(String.Empty, DOC_FONT))
        c.FixedHeight = H
        c.Border = PdfPCell.NO_BORDER

        Dim nPT As New PdfPTable(1)

        If m_Counter = 0 Then

            FormatCell(c)
            nPT.AddCell(c)
            nPT.TotalWidth = LRM
            Me.m_PDFTable.AddCell(nPT)
        End If

        m_HowMany += 1
        m_Counter += 1
        Me.m_PDFTable.AddCell(nt)

        ' With m_Across = 3, the third label moves m_Counter to 3, the right margin is added and
        ' the counter resets, so the next label starts a new row.
        If m_Counter = m_Across Then

            nPT = New PdfPTable(1)
            FormatCell(c)
            nPT.AddCell(c)
            nPT.TotalWidth = LRM
            Me.m_PDFTable.AddCell(nPT)

            m_Counter = 0
        Else

            nPT = New PdfPTable(1)
            FormatCell(c)
            nPT.AddCell(c)
            nPT.TotalWidth = GAP
            Me.m_PDFTable.AddCell(nPT)
        End If

    End Sub

    ''' <summary>
    ''' Wraps the text in a borderless cell and routes it through Add(PdfPCell). An empty or blank
    ''' string takes up one label position with no text.
    ''' </summary>
    Public Sub Add(ByVal s As String)
        If m_LabelType = LabelType.ReturnLabel Then
            DOC_FONT = New Font(iTextSharp.text.Font.COURIER, 8, iTextSharp.text.Font.NORMAL)
        End If
        Dim c As New PdfPCell()
        c = New PdfPCell(New Phrase(s, DOC_FONT))
        c.Border = PdfPCell.NO_BORDER
        Add(c)
    End Sub

    Public Sub Add(ByVal sa() As String)
        For x As Integer = 0 To sa.Length - 1
            Add(sa(x))
        Next
    End Sub

    ''' <summary>
    ''' An element that can't be converted to String sets StatusGood to False and is skipped. The
    ''' remaining elements are still added.
    ''' </summary>
    Public Sub Add(ByVal al As ArrayList)
        For x As Integer = 0 To al.Count - 1
            Try
                Add(CType(al(x), String))
            Catch ex As Exception
                StatusGood = False
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Puts the label text in a one-cell table of height H, formatted for the label type, and
    ''' places it through Add(PdfPTable). Initialize uses this path for every mailing record.
    ''' </summary>
    Public Sub AppendPostnet(ByVal label As String)

        If m_LabelType = LabelType.ReturnLabel Then
            DOC_FONT = New Font(iTextSharp.text.Font.COURIER, 8, iTextSharp.text.Font.NORMAL)
        End If

        Dim nPT As New PdfPTable(1)

        Dim c As New PdfPCell(New Phrase(label, DOC_FONT))
        c.FixedHeight = H
        c.Border = PdfPCell.NO_BORDER

        FormatCell(c)
        nPT.AddCell(c)
        nPT.TotalWidth = W

        Add(nPT)

    End Sub

    Public Function Finish() As Boolean

        ' Fills a partly used last row. With 3 across and 1 label in the row, cells 0 to 2
        ' (margin, label, gap) exist. The loop adds cells 3 to 5 and the final AddCell adds column
        ' 6, giving all 7.
        If m_Counter > 0 AndAlso m_Counter < m_Across Then
            For x As Integer = (m_Counter * 2) + 1 To m_Cols.Length - 2
                Me.m_PDFTable.AddCell("")
                m_Counter += 1
            Next
            Me.m_PDFTable.AddCell("")
        End If

        ' WriteLabels sits on the left of AndAlso, so the table is added to the document even when
        ' an earlier step already set StatusGood to False.
        Me.StatusGood = WriteLabels() AndAlso Me.StatusGood

        ' Closing flushes the PDF into the writer's MemoryStream, which Initialize reads right
        ' after Finish returns.
        m_document.Close()

        Return StatusGood


    End Function

    ''' <summary>
    ''' A value of 9 leaves that alignment unchanged, so SetAlignment(9, PdfPCell.ALIGN_CENTER)
    ''' changes only the horizontal setting.
    ''' </summary>
    Public Sub SetAlignment(ByVal vertical As Integer, ByVal horizontal As Integer)

        If horizontal <> 9 Then
            m_HAlignment = horizontal
        End If
        If vertical <> 9 Then
            m_VAlignment = vertical
        End If

    End Sub


    Private Sub Initialize()

        Dim ms As New MemoryStream(25000)
        Dim LabelText As String

        Dim IsoStore As IsolatedStorageFile
        IsoStore = FileStorage.GetIsolatedStorageFile()

        ' StatusGood becomes True only when there are labels. The empty case posts the
        ' NoPrintLabels message and leaves PDFFileBytes as Nothing.
        If m_MailingLabels.Count > 0 Then
            StatusGood = True
            Try
                m_PDFWriter = PdfWriter.GetInstance(m_document, ms)

            Catch ex As Exception
                Throw ex

            End Try

            m_document.AddCreationDate() 'Shows the date and time the labels were printed in the PDF properties 
            m_document.AddSubject("Mailing Labels")
            ' The document must be open before content can be written to it. It stays open until
            ' Finish closes it.
            m_document.Open()

            m_PDFContentByte = m_PDFWriter.DirectContent()
            m_ColumnText = New ColumnText(m_PDFContentByte)
            m_ColumnText.SetSimpleColumn(0.0F, Me.TBM, PageSize.LETTER.Width, PageSize.LETTER.Height - (Me.TBM * 2), 0.0F, PdfPCell.ALIGN_MIDDLE)

            ' The upper bound works out to 2 * across, so the array holds 2 * across + 1 widths; 3
            ' across gives 7 columns.
            ReDim m_Cols(CInt(m_Across) + (CInt(m_Across) - 1) - 1 + 2)

            Dim lenTable As Single = 0

            m_PDFTable = New PdfPTable(m_Cols.Length)
            m_PDFTable.DefaultCell.Border = PdfPCell.NO_BORDER

            ' Column 0 and the last column get LRM. In between, odd indexes get W and even ones
            ' GAP, so 3 across gives LRM, W, GAP, W, GAP, W, LRM and a total width of 2*LRM + 3*W
            ' + 2*GAP.
            For c = 0 To m_Cols.Length - 1
                If c = 0 OrElse c = m_Cols.Length - 1 Then
                    m_Cols(c) = LRM
                    lenTable += LRM
                Else
                    If (c + 1) Mod 2 <> 0 AndAlso Not c = m_Cols.Length - 1 Then
                        m_Cols(c) = GAP
                        lenTable += GAP
                    Else
                        m_Cols(c) = W
                        lenTable += W
                    End If
                End If
            Next
            Try
                m_PDFTable.TotalWidth = lenTable

                m_PDFTable.SetWidths(m_Cols)
                ' Locking makes the table use TotalWidth in points rather than a share of the page
                ' width.
                m_PDFTable.LockedWidth = True
                m_PDFTable.DefaultCell.PaddingBottom = 0
                m_PDFTable.DefaultCell.PaddingTop = 0
            Catch ex As DocumentException
                StatusGood = False
                m_StatusMessage = StringTable.PrintLabels.InformationalMessages.PrintLabelsFailure
            End Try


            ' Blank labels fill the positions before the start label. For example, start label 5
            ' with 3 across leaves the first row blank and puts one blank in the second row.
            If m_StartLabel > 1 Then
                For x As Integer = 1 To m_StartLabel - 1
                    Me.Add(String.Empty)
                Next
            End If

            For index = 0 To m_MailingLabels.Count - 1
                ' ContactInfo joins title, first and last name with spaces, so it is never empty
                ' before GetLabelText trims it.
                LabelText = GetLabelText(m_LabelType, m_MailingLabels(index).ContactTitle & " " & m_MailingLabels(index).ContactFirstName & " " & m_MailingLabels(index).ContactLastName, m_MailingLabels(index).Name, m_MailingLabels(index).MailingAddress)
                Me.AppendPostnet(LabelText)
            Next

            Finish()

            m_PDFFileBytes = ms.ToArray()
        Else
            m_StatusMessage = StringTable.PrintLabels.InformationalMessages.NoPrintLabels
        End If

        CheckStatus()

    End Sub

    ''' <summary>
    ''' Builds the label lines separated by Environment.NewLine. Return labels get one name line
    ''' (the contact, or the name when the contact is blank) and only the first street line. Other
    ''' types get the contact line, the name line when it is present, and the second street line
    ''' when it is not blank. The city line ends the text with no trailing newline.
    ''' </summary>
    Private Function GetLabelText(ByVal LabelType As LabelType, ByVal ContactInfo As String, ByVal Name As String, ByVal MailingAddress As Address) As String
        'NL is to make it easier to put into a MultiLine text box when testing/debugging without having to process the new line.
        Dim NL As String = String.Empty
        If Me.m_LabelType = LabelType.ReturnLabel Then
            NL = NL & If(ContactInfo.Trim.Length = 0, Name.Trim, ContactInfo.Trim) & m_NewLine
        Else
            If Name.Trim = "" Then
                NL = NL & ContactInfo.Trim & m_NewLine
            Else
                NL = NL & ContactInfo.Trim & m_NewLine & Name.Trim & m_NewLine
            End If
        End If

        NL = NL & MailingAddress.StreetAddress1 & m_NewLine

        If Me.m_LabelType <> LabelType.ReturnLabel Then
            If Not (String.IsNullOrWhiteSpace(MailingAddress.StreetAddress2)) Then
                NL = NL & MailingAddress.StreetAddress2 & m_NewLine
            End If

        End If

        ' A ZIP with at least nine characters, hyphens aside, is printed as ZIP+4, so "123456789"
        ' gives "12345-6789". Any other ZIP is printed as stored.
        Dim Zip As String = MailingAddress.ZipCode.Replace("-", "")
        ' Only the first nine digits are used, so "12345-67890" becomes "1234567890" and prints as
        ' "12345-6789".
        If Zip.Length >= 9 Then
            NL = NL & MailingAddress.City & ", " & MailingAddress.State.Abbreviation & " " & Zip.Substring(0, 5) & "-" & Zip.Substring(5, 4)
        Else
            NL = NL & MailingAddress.City & ", " & MailingAddress.State.Abbreviation & " " & MailingAddress.ZipCode
        End If
        Return NL
    End Function

    ''' <summary>
    ''' m_StatusMessage is assigned only on the layout-failure and empty-list paths, so after a good
    ''' run it is posted as Nothing.
    ''' </summary>
    Private Sub CheckStatus()
        PostStatusMessage(m_StatusMessage)
    End Sub

    ''' <summary>
    ''' Adds the finished table to the document. A DocumentException is reported as False instead of
    ''' being thrown.
    ''' </summary>
    Protected Friend Overridable Function WriteLabels() As Boolean
        Try
            m_document.Add(m_PDFTable)
        Catch ex As DocumentException
            StatusGood = False
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Applies wrap and padding, then rules for each label type. Address labels use the
    ''' SetAlignment values and return labels are fixed to top-left. Shipping labels are bottom-left
    ''' with the left padding set to 45% of the label width, so a 288 point (4 inch) label gets
    ''' 129.6 points.
    ''' </summary>
    Protected Friend Overridable Sub FormatCell(ByVal cell As PdfPCell)

        cell.NoWrap = Me.m_NoCellWrap
        cell.PaddingLeft = Me.m_CellLeftPadding
        Select Case m_LabelType
            Case LabelType.AddressLabel
                cell.VerticalAlignment = Me.m_VAlignment
                cell.HorizontalAlignment = Me.m_HAlignment
            Case LabelType.ReturnLabel
                cell.VerticalAlignment = PdfPCell.ALIGN_TOP
                cell.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            Case LabelType.ShippingLabel
                cell.PaddingRight = Me.m_CellLeftPadding
                cell.PaddingBottom = Me.m_CellLeftPadding
                cell.PaddingLeft = W * 0.45
                cell.VerticalAlignment = PdfPCell.ALIGN_BOTTOM
                cell.HorizontalAlignment = PdfPCell.ALIGN_LEFT
        End Select


    End Sub

    ''' <summary>
    ''' Starts a new page. A DocumentException only sets StatusGood to False.
    ''' </summary>
    Protected Friend Overridable Sub NewPage()

        Try
            m_document.NewPage()

        Catch ex As DocumentException
            StatusGood = False

        End Try
    End Sub

End Class
