' Prints Code 39 barcode labels through a WPF print dialog, rendering each label as its own image.
' The public Print forwards to the private one. It asks for a printer, then reads the imageable
' area and resolution from the chosen queue. For each label it then renders the barcode with its
' caption, checks that it fits, centers it on a page-sized image and prints that. When a quantity
' is given, the label values are numbered by adding a counter to the numeric prefix. The first
' failure shows an error and returns False, and True comes back only after the loop finishes.
Imports System.IO
Imports Barcode
Imports Tormevo.Model
Imports System.Windows
Imports System.Windows.Controls

Public NotInheritable Class PrintBarCodeLabels
  ''' <summary>
  ''' Values are packed ARGB colors, opaque white and opaque black, handed straight to the fill and
  ''' text drawing calls.
  ''' </summary>
  Private Enum BarCodeColors
    BackGround = &HFFFFFFFF
    ForeGround = &HFF000000
  End Enum

#Region "Exposed Methods"
  ''' <summary>
  ''' Always uses Code 39. With Quantity Nothing one label prints with the prefix unchanged. With a
  ''' value, labels are numbered from the prefix: prefix "1000" and Quantity 3 give 1000, 1001,
  ''' 1002.
  ''' </summary>
  Public Shared Function Print(LabelPrefix As String, Optional Quantity As Integer? = Nothing) As Boolean
    Return Print(BarcodeEnum.Code39, LabelPrefix, Quantity)
  End Function

#End Region

  Private Shared Function Print(ByVal BarCodeType As Barcode.BarcodeEnum, LabelPrefix As String, Optional Quantity As Integer? = Nothing) As Boolean
    ' A missing quantity means a single label. Zero or a negative quantity skips the loop, so the
    ' method returns True after the dialog without printing.
    Dim m_AccountQty As Integer = If(Quantity, 1)

    'start printing
    Dim printer As PrintDialog = New PrintDialog()

    'display print dialog box
    If printer.ShowDialog() = False Then
      'if printer is not selected than we are cancelling the save, so... return false
      Return False
    End If

    For i As Integer = 0 To m_AccountQty - 1
      Dim code As ImageDocumentStream = Nothing
      ' The Finally disposes the barcode image on every path, including the early Returns inside
      ' the loop.
      Try
        'get page information
        Dim pageSize As Size = GetPageSize(printer)
        Dim clientArea As Rect = GetPageClientArea(printer)
        Dim resolution As Point = GetPageResolution(printer)

        'create and add each label msg to the page
        Dim barcodeValue As String = Nothing
        ' Numbered mode applies whenever a quantity was passed, even Quantity 1, which yields
        ' prefix + 0.
        If Quantity.HasValue OrElse m_AccountQty > 1 Then
          code = GetBarCodeVisual(resolution, BarCodeType, LabelPrefix, i)
          Try
            ' A non-numeric prefix makes the numbered value throw here. The message then falls
            ' back to the raw prefix, and the image call has already returned Nothing for the same
            ' reason.
            barcodeValue = GetBarCodeValue(BarCodeType, LabelPrefix, i)
          Catch
            barcodeValue = LabelPrefix
          End Try
        Else
          code = GetBarCodeVisual(resolution, BarCodeType, LabelPrefix, Nothing)
          barcodeValue = GetBarCodeValue(BarCodeType, LabelPrefix, Nothing)
        End If

        ' A label that cannot be rendered stops the whole run, so later labels are never
        ' attempted.
        If code Is Nothing Then
          MessageBoxHelper.Err(String.Format("Barcode {0} was not generated successfully.  Any remaining barcodes will not be printed.", barcodeValue), "Print Barcode", MessageBoxButton.OK)
          Return False
        End If

        If code IsNot Nothing AndAlso BarCodeFitsOnPage(code, clientArea) Then
          ' The output image takes the imageable area's width and height, and the queue name, so
          ' it matches the printer rather than the barcode.
          Using finalLabel As ImageDocumentStream = GetFinalVisual(code, printer.PrintQueue.FullName, clientArea.Width, clientArea.Height, resolution.X, resolution.Y)
            ' Zero thickness is passed because the image already spans only the imageable area.
            If finalLabel.Print(New Thickness(0)) = False Then
              MessageBoxHelper.Err(String.Format("Barcode {0} was not printed.  Any remaining barcodes will not be printed.", barcodeValue), "Print Barcode", MessageBoxButton.OK)
              Return False
            End If

          End Using

        Else
          MessageBoxHelper.Err(String.Format("Barcode {0} is too large to print.  Any remaining barcodes will not be printed.", barcodeValue), "Print Barcode", MessageBoxButton.OK)
          Return False

        End If

      Finally
        If code IsNot Nothing Then
          code.Dispose()
          code = Nothing
        End If

      End Try
    Next

    Return True

  End Function

  ''' <summary>
  ''' For each of the four orientations the ticket may report, a page taller than wide gets width
  ''' and height swapped, so 816 x 1056 becomes 1056 x 816. Other orientation values leave the size
  ''' as read.
  ''' </summary>
  Private Shared Function GetPageSize(ByVal printer As PrintDialog) As Size
    Dim pageSize As New Size(printer.PrintableAreaWidth, printer.PrintableAreaHeight)
    pageSize = New Size(printer.PrintableAreaWidth, printer.PrintableAreaHeight)


    ' if the printer's orientation is set to landscape, 
    ' the paper width (pageSize.Width) should be greater than the paper height (pageSize.Height)

    Select Case printer.PrintTicket.PageOrientation
      Case Printing.PageOrientation.Landscape
        If pageSize.Height > pageSize.Width Then
          printer.PrintTicket.PageOrientation = Printing.PageOrientation.Landscape
          pageSize = New Size(pageSize.Height, pageSize.Width)
        End If
      Case Printing.PageOrientation.Portrait
        If pageSize.Height > pageSize.Width Then
          printer.PrintTicket.PageOrientation = Printing.PageOrientation.Portrait
          pageSize = New Size(pageSize.Height, pageSize.Width)
        End If
      Case Printing.PageOrientation.ReverseLandscape
        If pageSize.Height > pageSize.Width Then
          printer.PrintTicket.PageOrientation = Printing.PageOrientation.ReverseLandscape
          pageSize = New Size(pageSize.Height, pageSize.Width)
        End If
      Case Printing.PageOrientation.ReversePortrait
        If pageSize.Height > pageSize.Width Then
          printer.PrintTicket.PageOrientation = Printing.PageOrientation.ReversePortrait
          pageSize = New Size(pageSize.Height, pageSize.Width)
        End If
    End Select

    Return pageSize

  End Function

  ''' <summary>
  ''' The origin offsets are taken as equal margins on both sides. If the remaining width is not
  ''' positive or exceeds the imageable extent, the extent is used and centered instead. For
  ''' example, width 816, origin 20 and extent 760 give 776, which is above 760, so the result is
  ''' width 760 at x = (816 - 760) / 2 = 28. Height follows the same rule.
  ''' </summary>
  Private Shared Function GetPageClientArea(ByVal printer As PrintDialog) As Rect
    Dim capabilities As Printing.PrintCapabilities = printer.PrintQueue.GetPrintCapabilities(printer.PrintTicket)

    Dim x As Double = capabilities.PageImageableArea.OriginWidth
    Dim y As Double = capabilities.PageImageableArea.OriginHeight

    ' if we can't get printable area width, 
    ' or it mysteriously returns a result much less than the extent area (10%? 10 pixels less?)
    ' capabilities.PageImageableArea.ExtentWidth is a popular number with Epson printers
    Dim printableWidth As Double = printer.PrintableAreaWidth - (2 * x)
    If printableWidth <= 0 OrElse printableWidth > capabilities.PageImageableArea.ExtentWidth Then
      printableWidth = capabilities.PageImageableArea.ExtentWidth
      x = (printer.PrintableAreaWidth - capabilities.PageImageableArea.ExtentWidth) / 2
    End If

    Dim printableHeight As Double = printer.PrintableAreaHeight - (2 * y)
    If printableHeight <= 0 OrElse printableHeight > capabilities.PageImageableArea.ExtentHeight Then
      printableHeight = capabilities.PageImageableArea.ExtentHeight
      y = (printer.PrintableAreaHeight - capabilities.PageImageableArea.ExtentHeight) / 2
    End If

    Using pd = New Drawing.Printing.PrintDocument()
      pd.PrinterSettings.PrinterName = printer.PrintQueue.FullName
    End Using

    Return New Rect(x, y, printableWidth, printableHeight)

  End Function

  ''' <summary>
  ''' Both values stay 0 when the ticket carries no PageResolution, and that 0 is then passed on to
  ''' the image constructors.
  ''' </summary>
  Private Shared Function GetPageResolution(ByVal printer As PrintDialog) As Point
    Dim dpiX As Double = 0
    Dim dpiY As Double = 0

    If printer.PrintTicket.PageResolution IsNot Nothing Then
      dpiX = printer.PrintTicket.PageResolution.X.Value
      dpiY = printer.PrintTicket.PageResolution.Y.Value
    End If
    Return New Point(dpiX, dpiY)

  End Function

  ''' <summary>
  ''' Margins are what the client rectangle leaves on each side. A page 816 wide with the area at x
  ''' 28 and width 760 gives a right margin of 816 - 760 - 28 = 28.
  ''' </summary>
  Private Shared Function GetPageMargins(pageSize As Size, clientArea As Rect) As Thickness
    Dim left As Double = clientArea.X
    Dim right As Double = pageSize.Width - clientArea.Width - clientArea.X
    Dim top As Double = clientArea.Y
    Dim bottom As Double = pageSize.Height - clientArea.Height - clientArea.Y

    Return New Thickness(left, top, right, bottom)

  End Function

  Private Shared Function BarCodeFitsOnPage(ByVal BarCode As ImageDocumentStream, ByVal clientArea As Rect) As Boolean

    If BarCode Is Nothing Then Return False

    ' At 96 units per inch the barcode needs a quarter inch (24) of spare height and a half inch
    ' (48) of spare width, with strict comparisons. A 980-high barcode in a 1000-high area fails,
    ' because 1004 is not less than 1000.
    Return (BarCode.Height + ((1 / 4) * 96.0)) < clientArea.Height AndAlso (BarCode.Width + ((1 / 2) * 96.0)) < clientArea.Width

  End Function

  ''' <summary>
  ''' The caller owns the returned image and must dispose it, which Print does with Using.
  ''' </summary>
  Private Shared Function GetFinalVisual(ByVal BarCode As ImageDocumentStream, ByVal PrinterName As String, Width As Double, Height As Double, DpiX As Double, DpiY As Double) As ImageDocumentStream
    'Create the document stream for the final output (account barcode)
    Dim finalLabel As New ImageDocumentStream(PrinterName, Width, Height, DpiX, DpiY)

    'clear out background
    finalLabel.FillRectangle(BarCodeColors.BackGround, New Point())

    'Draw the barcode & the text, centered on the document
    Dim y As Double = (finalLabel.Height - BarCode.Height) / 2
    Dim x As Double = (finalLabel.Width - BarCode.Width) / 2

    Try
      x = If((x / (finalLabel.Width - BarCode.Width) <= 0.05), 0, x)
    Catch ex As Exception
      x = 0
    End Try

    ' The source rectangle covers the whole barcode image and the destination keeps its size, so
    ' the barcode is copied unscaled at the computed offset.
    Dim destRect As New Rect(x, y, BarCode.Width, BarCode.Height)
    Dim srcRect As New Rect(New Size(BarCode.Width, BarCode.Height))
    finalLabel.DrawImage(BarCode, destRect, srcRect)

    'Commit up the document
    finalLabel.Commit()

    Return finalLabel

  End Function

  ''' <summary>
  ''' Any existing file is replaced. The stream is rewound before copying so the whole image is
  ''' written, and rewound again afterwards so the caller can still read or print it.
  ''' </summary>
  Private Shared Sub SaveVisualToFile(ByVal Visual As ImageDocumentStream, ByVal FileName As String)

    If File.Exists(FileName) Then File.Delete(FileName)

    Using fs As New FileStream(FileName, FileMode.Create, FileAccess.Write)
      Visual.Seek(0, SeekOrigin.Begin)
      Visual.CopyTo(fs)
      fs.Flush()
      fs.Close()
      Visual.Seek(0, SeekOrigin.Begin)

    End Using

  End Sub

  ''' <summary>
  ''' Only Code 39 produces an image. Any other type, or any exception while rendering, yields
  ''' Nothing, which Print reports as a barcode that was not generated.
  ''' </summary>
  Private Shared Function GetBarCodeVisual(resolution As Point, ByVal BarCodeType As BarcodeEnum, ByVal LabelPrefix As String, Counter As Integer?) As ImageDocumentStream
    Try
      Select Case BarCodeType
        Case BarcodeEnum.Code39
          Return GetCode39Grid(resolution, LabelPrefix, Counter)
      End Select
      Return Nothing

    Catch
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Unlike the image call this does not catch errors, which is why Print wraps the numbered case
  ''' in its own Try.
  ''' </summary>
  Private Shared Function GetBarCodeValue(ByVal BarCodeType As BarcodeEnum, ByVal LabelPrefix As String, Counter As Integer?) As String
    Select Case BarCodeType
      Case BarcodeEnum.Code39
        Return EncodeCode39Value(LabelPrefix, Counter)
    End Select
    Return Nothing
  End Function

  Private Shared Function EncodeCode39Value(ByVal LabelPrefix As String, Counter As Integer?) As String
    If Counter.HasValue Then
      ' CDec parses the prefix as a number, so a non-numeric prefix throws here and leading zeros
      ' are lost: "00120" with counter 2 gives "122".
      Return (CDec(LabelPrefix) + Counter.Value).ToString("0")
    Else
      Return LabelPrefix
    End If

  End Function

  ''' <summary>
  ''' The start and stop asterisks that Code 39 requires are added around the value before measuring
  ''' and drawing.
  ''' </summary>
  Private Shared Function GetCode39Grid(resolution As Point, LabelPrefix As String, Counter As Integer?) As ImageDocumentStream
    'This code draws a barcode using the code39 font.
    'It also prints the barcode value below the barcode.
    Dim BarCode As String = String.Concat("*", EncodeCode39Value(LabelPrefix, Counter), "*")

    'First, measure the heights of the barcode and the value text
    ' so we know how much vertical space they will need to be printed.

    Dim barCodeSize As New Size(0, 0)
    Dim barCodeNumberSize As New Size(0, 0)

    ' The scratch image is only for measuring: 46 quarter inches by 16 eighth inches at 96 units
    ' per inch, which is 1104 by 192, and it is disposed right after.
    Using imgFontMeasure As New ImageDocumentStream((1 / 4) * 96.0 * 46, (1 / 8) * 96.0 * 16, resolution.X, resolution.Y)
      imgFontMeasure.SetEmbeddedFont("Code39Font.ttf", (1 / 3) * 96.0, False)
      barCodeSize = imgFontMeasure.MeasureString(BarCode, New Size(imgFontMeasure.Width, imgFontMeasure.Height))
      'Then switch fonts to measure the value text printed below the barcode.
      imgFontMeasure.SetFont("Courier New", 10, True)
      ' The caption is measured from the same asterisk-wrapped string, because that is the text
      ' drawn below the bars.
      barCodeNumberSize = imgFontMeasure.MeasureString(BarCode, New Size(imgFontMeasure.Width, imgFontMeasure.Height))
    End Using

    ' Create a canvas just large enough to contain the barcode
    Dim destWidth As Double = If(barCodeSize.Width > barCodeNumberSize.Width, barCodeSize.Width, barCodeNumberSize.Width)
    ' The canvas is as wide as the wider of the two strings. Its height adds both heights plus 3,
    ' which leaves a 1-unit top gap for the bars at y = 1 and room for the caption at barcode
    ' height + 2.
    Dim DestHeight As Double = barCodeSize.Height + barCodeNumberSize.Height + 3
    Dim finalLabel As New ImageDocumentStream(destWidth, DestHeight, resolution.X, resolution.Y)

    'clear out background
    finalLabel.FillRectangle(BarCodeColors.BackGround, New Point())

    'Draw the barcode, at the top
    finalLabel.SetEmbeddedFont("Code39Font.ttf", (1 / 3) * 96.0, False)
    ' The bars are centered horizontally, so a caption wider than the bars leaves equal white
    ' space on both sides.
    finalLabel.DrawString(BarCode, BarCodeColors.ForeGround, (finalLabel.Width - barCodeSize.Width) / 2, 1)

    'Finally, print the barcode value below the barcode.

    finalLabel.ApplyMonochromeFilter(New Size(finalLabel.Width, finalLabel.Height), 1)

    ' The monochrome filter runs after the bars are drawn and before this caption, so only the bar
    ' pixels pass through it.
    finalLabel.SetFont("Courier New", 10, True)
    finalLabel.DrawString(BarCode, BarCodeColors.ForeGround, (finalLabel.Width - barCodeNumberSize.Width) / 2, barCodeSize.Height + 2)

    Return finalLabel

  End Function

End Class
