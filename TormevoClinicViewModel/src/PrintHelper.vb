' Turns a list of instruments into a print job of three-check pages, then renders each check slot
' as a block of PCL bytes. GeneratePrintJob splits instruments by GroupId and then by the printer
' tray their type maps to. It fills each page's three positions in order and pads leftover
' positions with void placeholders. GeneratePcl then emits, for one printed instrument, a
' positioned raster header, the configured template image, the raster end and the text and MICR
' commands. Every coordinate comes from CheckPositions in Configuration.Current, shifted down by
' the slot's position and by the caller's printer offsets.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Framework.My.Resources
Imports Tormevo.Model.Configuration
Imports System.Text

Public Class PrintHelper

  ''' <summary>
  ''' Width of one MICR character, used to place the serial number so that it ends at its configured
  ''' horizontal position instead of starting there.
  ''' </summary>
  Private Const micrCharacterWidthAt600DPI As Integer = 75
  ''' <summary>
  ''' Vertical distance between the three check slots on a page: position 1 adds 0, position 2 adds
  ''' 2200 and position 3 adds 4400.
  ''' </summary>
  Private Const checkOffset As Integer = 2200
  ''' <summary>
  ''' Top-left corner of the template raster image. GeneratePcl adds the slot offset and the
  ''' caller's printer offsets to it.
  ''' </summary>
  Private Const overlayHorizontalPosition As Integer = 85   ' In 600 DPI units.
  Private Const overlayVerticalPosition As Integer = 140    ' In 600 DPI units.

  ''' <summary>
  ''' Tray 2 maps to Tray1Upper, 3 to Tray2Lower and 4 to PaperDeck. Any other number, including 1,
  ''' 0 or a negative value, also falls back to Tray1Upper.
  ''' </summary>
  Public Shared Function MapTrayNumberToTray(ByVal trayNumber As Integer) As PrinterTray
    Select Case trayNumber
      Case 2
        Return PrinterTray.Tray1Upper
      Case 3
        Return PrinterTray.Tray2Lower
      Case 4
        Return PrinterTray.PaperDeck
      Case Else
        Return PrinterTray.Tray1Upper
    End Select
  End Function

  ''' <summary>
  ''' Takes the first configured CheckPosition whose Type equals the instrument type's string value
  ''' and whose Description matches fieldName, ignoring case under the current culture. When nothing
  ''' matches it throws ArgumentException naming fieldName, so every field GeneratePcl prints needs
  ''' a matching configuration row, or rendering that instrument fails.
  ''' </summary>
  Public Shared Function GetPositionAndFormattingDataByInstrumentTypeAndFieldName(ByVal instrumentType As InstrumentType, ByVal fieldName As String) As PositionFormatData

    Dim instrumentTypeText As String = instrumentType.GetStringValue()
    Dim checkPosition As Model.Lookup.CheckPosition = (From item In Configuration.Current.CheckPositions
                                                 Where item.Type = instrumentTypeText AndAlso String.Equals(item.Description, fieldName, StringComparison.CurrentCultureIgnoreCase)).FirstOrDefault

    If checkPosition Is Nothing Then Throw New ArgumentException(String.Format("No matching position/format data was found for the specified instrument type ({0}) and field name ({1})", instrumentTypeText, fieldName), "fieldName")

    Return New PositionFormatData(checkPosition)

  End Function

  ''' <summary>
  ''' Picks the template whose Name equals the instrument type's string value and returns its normal
  ''' or VOID raster. A blank image from PclCommands is returned when there is no such template or
  ''' when the chosen raster has zero length.
  ''' </summary>
  Public Shared Function GetRasterBytesByInstrumentType(ByVal instrumentType As InstrumentType,
                                                        ByVal isVoid As Boolean) As Byte()

    Dim instrumentTypeText As String = instrumentType.GetStringValue()
    Dim checkTemplate As CheckTemplate = (From item In Configuration.Current.CheckTemplates
                                          Where item.Name = instrumentTypeText).FirstOrDefault
    If checkTemplate IsNot Nothing Then
      If Not isVoid Then
        If checkTemplate.RasterData.Length > 0 Then
          Return checkTemplate.RasterData
        Else
          Return PclCommands.BuildBlankImagePcl()
        End If
      Else
        If checkTemplate.VOIDRasterData.Length > 0 Then
          Return checkTemplate.VOIDRasterData
        Else
          Return PclCommands.BuildBlankImagePcl()
        End If
      End If
    Else
      Return PclCommands.BuildBlankImagePcl()
    End If

  End Function

  ''' <summary>
  ''' Macro mappings are passed through to the job unchanged. Pages are built per group, then per
  ''' tray, so one page never mixes groups or trays. An instrument whose type has no key in trayMap
  ''' never lands in any tray list and so gets no page.
  ''' </summary>
  Public Shared Function GeneratePrintJob(ByVal instruments As List(Of Instrument),
                                          ByVal trayMap As Dictionary(Of InstrumentType, PrinterTray),
                                          Optional ByVal macroMappings As List(Of MacroMap) = Nothing) As Job

    Dim printJob As New Job With {.MacroMappings = macroMappings}

    ' We must process each group separately to avoid checks from different accounts/vendors from printing on the same physical form.
    Dim groupIds As List(Of Integer) = instruments.Select(Function(item) item.GroupId).Distinct.ToList
    For Each groupId In groupIds
      Dim instrumentGroup As Integer = groupId
      ' Get the instruments for the group, then get a list of the unique types of checks for the instrument list.
      Dim groupInstruments As List(Of Instrument) = (From item In instruments
                                                     Where item.GroupId = instrumentGroup).ToList
      Dim instrumentTypeList As List(Of InstrumentType) = (From item In groupInstruments
                                                           Select item.InstrumentType).Distinct.ToList

      ' Get the list of printer trays needed for the checks we require for the group.
      Dim trayList As List(Of PrinterTray) = (From item In trayMap
                                              Where instrumentTypeList.Any(Function(subitem) subitem = item.Key)
                                              Select item.Value).Distinct.ToList

      For Each printerTray In trayList
        ' Next, we need to group the printer tray instruments by type as now we will segregate the instruments to be printed per-page per tray.
        Dim trayInstrumentsWithinGroup As List(Of KeyValuePair(Of InstrumentType, PrinterTray)) = (From item In trayMap Where item.Value = printerTray).ToList
        Dim trayInstruments As List(Of Instrument) = (From item In groupInstruments
                                                      Where trayInstrumentsWithinGroup.Any(Function(subitem) subitem.Key = item.InstrumentType)).ToList
        ' Calculate the number of pages required to print these instruments
        Dim numberOfPagesNeeded As Integer = Math.Floor(trayInstruments.Count / 3)
        numberOfPagesNeeded += If(trayInstruments.Count Mod 3 > 0, 1, 0)

        ' If there are no instruments to print, we will default our print count to 1 page so the instrument is generated and a
        ' check placeholder is printed.
        If numberOfPagesNeeded = 0 Then numberOfPagesNeeded += 1

        ' instrumentCount indexes trayInstruments across all pages of this tray. Both it and
        ' lastPrintedInstrumentType restart for every tray.
        Dim instrumentCount As Integer = 0
        ' Void placeholders reuse the type of the most recent real instrument, so GeneratePcl
        ' picks that type's VOID raster for them.
        Dim lastPrintedInstrumentType As InstrumentType = InstrumentType.Unknown

        For pageCount As Integer = 1 To numberOfPagesNeeded
          ' Each page is tied to the job and sent to the current tray.
          Dim printedPage = New PrintedPage With {.Job = printJob, .Tray = printerTray}
          ' Loop 3 times for each position on the page containing a physical check.
          For pageInstrumentCount As Integer = 1 To 3
            If trayInstruments.Count > instrumentCount Then
              ' The slot number 1 to 3 becomes the printed position, which GeneratePcl turns into
              ' the vertical offset. With 7 instruments, page 3 gets instrument 7 at position 1
              ' and voids at positions 2 and 3.
              Dim printedInstrument = New PrintedInstrument(trayInstruments(instrumentCount), CType(pageInstrumentCount, PrintedInstrumentPosition))
              printedPage.AddInstrument(printedInstrument)
              lastPrintedInstrumentType = printedInstrument.Instrument.InstrumentType
              instrumentCount += 1
            Else
              ' Once there are no more instruments to print on the page, we print a blank (void) check for placement, for all remaining
              ' instrument positions.
              Dim instrument As New Instrument With {.InstrumentType = lastPrintedInstrumentType}
              ' A placeholder instrument is created with only its type set. IsVoid makes
              ' GeneratePcl skip all text and MICR output for it.
              Dim printedInstrument = New PrintedInstrument(instrument, CType(pageInstrumentCount, PrintedInstrumentPosition)) With {.IsVoid = True}
              printedPage.AddInstrument(printedInstrument)
            End If
          Next
          ' A page is added only after all three positions are filled, so each page carries
          ' exactly three printed instruments.
          printJob.PrintedPages.Add(printedPage)
        Next
      Next

    Next
    Return printJob
  End Function

  ''' <summary>
  ''' Builds one byte array in this order: the ASCII raster header, the raster image bytes, the
  ''' ASCII raster end, then the field text in code page 1252. It stores the array in PclData. A
  ''' void instrument gets only the raster sections. The two offsets are added to every horizontal
  ''' and vertical coordinate emitted.
  ''' </summary>
  Public Shared Sub GeneratePcl(ByRef printedInstrument As PrintedInstrument,
                                ByVal printerType As PrinterType,
                                Optional ByVal printerHorizontalOffset As Integer = 0,
                                Optional ByVal printerVerticalOffset As Integer = 0)

    Dim instrument As Instrument = printedInstrument.Instrument

    Dim initialPclString As New StringBuilder
    Dim finalPclString As New StringBuilder
    Dim fieldPclString As New StringBuilder

    ' Shifts everything down to the instrument's slot: position 3 gives 2200 × 2 = 4400.
    Dim yOffsetForPosition As Integer = (checkOffset * (CInt(printedInstrument.PrintedPosition) - 1))

    ' Declares a raster area of 4650 by 1650 at 600 DPI, the size the template image is drawn
    ' into.
    initialPclString.Append(PclCommands.RasterImageWidthAndHeight(4650, 1650))
    initialPclString.Append(PclCommands.RasterResolution(PrinterResolution.SixHundredDpi))

    ' With zero printer offsets, position 2 places the image cursor at (85, 140 + 2200) = (85,
    ' 2340).
    initialPclString.Append(PclCommands.AbsoluteCursorPosition(overlayHorizontalPosition + printerHorizontalOffset,
                                                               overlayVerticalPosition + yOffsetForPosition + printerVerticalOffset))
    initialPclString.Append(PclCommands.RasterStart(PrinterRasterStartLocation.CurrentCursor))
    initialPclString.Append(PclCommands.RasterMoveLines(0))

    ' The raster end is written after the image bytes, so the text commands that follow come after
    ' the image in the stream.
    finalPclString.Append(PclCommands.RasterEnd(True))

    If Not printedInstrument.IsVoid Then

      ' Print the instrument fields, except for the food item list.
      For Each field In instrument.Fields.Where(Function(item) Not item.Key.StartsWith("Item"))
        Dim fieldFormat As PositionFormatData = GetPositionAndFormattingDataByInstrumentTypeAndFieldName(instrument.InstrumentType, field.Key)
        ' A configured font name is converted to the PrinterFont enum. An empty name uses the
        ' default proportional font.
        Dim font As PrinterFont = If(Not String.IsNullOrEmpty(fieldFormat.Font), CType(EnumExtensions.GetEnumFromString(fieldFormat.Font, GetType(PrinterFont)), PrinterFont), PclCommands.DefaultProportionalFont())
        Dim fontSize As Integer = fieldFormat.FontSize
        ' The font size is clamped to 2 through 48, so a configured 0 prints at 2 and 72 prints at
        ' 48.
        If fontSize < 2 Then fontSize = 2
        If fontSize > 48 Then fontSize = 48
        Dim fontStyle As PrinterFontStyle = If(Not String.IsNullOrEmpty(fieldFormat.FontStyle), CType(EnumExtensions.GetEnumFromString(fieldFormat.FontStyle, GetType(PrinterFontStyle)), PrinterFontStyle), PclCommands.DefaultFontStyle())
        Dim fontWeight As PrinterFontWeight = If(Not String.IsNullOrEmpty(fieldFormat.FontWeight), CType(EnumExtensions.GetEnumFromString(fieldFormat.FontWeight, GetType(PrinterFontWeight)), PrinterFontWeight), PclCommands.DefaultFontWeight())
        ' When DefaultText is configured it replaces the field's value. Fixed-width output uses
        ' Pitch and weight, while proportional output also takes the style and font.
        If fieldFormat.IsFixedWidth Then
          fieldPclString.Append(PclCommands.PrintFixedText(fieldFormat.HorizontalPosition + printerHorizontalOffset,
                                                           fieldFormat.VerticalPosition + yOffsetForPosition + printerVerticalOffset,
                                                           If(String.IsNullOrEmpty(fieldFormat.DefaultText), field.Value, fieldFormat.DefaultText),
                                                           fontSize, fieldFormat.Pitch, fontWeight))
        Else
          fieldPclString.Append(PclCommands.PrintProportionalText(fieldFormat.HorizontalPosition + printerHorizontalOffset,
                                                                  fieldFormat.VerticalPosition + yOffsetForPosition + printerVerticalOffset,
                                                                  If(String.IsNullOrEmpty(fieldFormat.DefaultText), field.Value, fieldFormat.DefaultText),
                                                                  fontSize, fontStyle, fontWeight, font))
        End If
      Next

      ' Food instruments also print the list of items, three columns per line.
      If instrument.InstrumentType = InstrumentType.FoodInstrument OrElse instrument.InstrumentType = InstrumentType.ManualFoodInstrument Then
        ' The query runs lazily: it is enumerated here for the items and again by Any for the
        ' end-of-list marker.
        Dim itemFields = instrument.Fields.Where(Function(item) item.Key.StartsWith("Item"))
        Dim itemListFormat As PositionFormatData = GetPositionAndFormattingDataByInstrumentTypeAndFieldName(instrument.InstrumentType, "ItemList")
        Dim itemFont As PrinterFont = If(Not String.IsNullOrEmpty(itemListFormat.Font), CType(EnumExtensions.GetEnumFromString(itemListFormat.Font, GetType(PrinterFont)), PrinterFont), PclCommands.DefaultProportionalFont())
        Dim itemFontSize As Integer = itemListFormat.FontSize
        If itemFontSize < 2 Then itemFontSize = 2
        If itemFontSize > 48 Then itemFontSize = 48
        Dim itemFontStyle As PrinterFontStyle = If(Not String.IsNullOrEmpty(itemListFormat.FontStyle), CType(EnumExtensions.GetEnumFromString(itemListFormat.FontStyle, GetType(PrinterFontStyle)), PrinterFontStyle), PclCommands.DefaultFontStyle())
        Dim itemFontWeight As PrinterFontWeight = If(Not String.IsNullOrEmpty(itemListFormat.FontWeight), CType(EnumExtensions.GetEnumFromString(itemListFormat.FontWeight, GetType(PrinterFontWeight)), PrinterFontWeight), PclCommands.DefaultFontWeight())
        ' Converts the font size in points to 600-DPI dots with 8% leading: a 10-point size gives
        ' 1.08 × 10 / 72 × 600 = 90 dots per line.
        Dim lineHeight As Integer = CInt(1.08 * itemFontSize / 72 * 600)
        ' Column widths are read from the HorizontalPosition of these two configuration rows, not
        ' from a dedicated width field.
        Dim quantityColumnFormat As PositionFormatData = GetPositionAndFormattingDataByInstrumentTypeAndFieldName(instrument.InstrumentType, "ItemQuantityColumnWidth")
        Dim quantityColumnWidth As Integer = quantityColumnFormat.HorizontalPosition
        Dim uomColumnFormat As PositionFormatData = GetPositionAndFormattingDataByInstrumentTypeAndFieldName(instrument.InstrumentType, "ItemUOMColumnWidth")
        Dim uomColumnWidth As Integer = uomColumnFormat.HorizontalPosition
        Dim itemCount As Integer = 0
        Dim lineCount As Integer = 0

        For Each itemField In itemFields
          ' Keys containing "UOM" move right by the quantity column width, and keys containing
          ' "Description" by the quantity plus UOM widths. Any other key prints at the list's left
          ' edge. A key containing both words lands in the Description column, because that check
          ' comes second.
          Dim columnOffset As Integer = 0
          If itemField.Key.Contains("UOM") Then columnOffset = quantityColumnWidth
          If itemField.Key.Contains("Description") Then columnOffset = quantityColumnWidth + uomColumnWidth
          If itemListFormat.IsFixedWidth Then
            fieldPclString.Append(PclCommands.PrintFixedText(itemListFormat.HorizontalPosition + printerHorizontalOffset + columnOffset,
                                                             itemListFormat.VerticalPosition + yOffsetForPosition + printerVerticalOffset + lineCount * lineHeight,
                                                             If(String.IsNullOrEmpty(itemListFormat.DefaultText), itemField.Value, itemListFormat.DefaultText),
                                                             itemFontSize, itemListFormat.Pitch, itemFontWeight))
          Else
            fieldPclString.Append(PclCommands.PrintProportionalText(itemListFormat.HorizontalPosition + printerHorizontalOffset + columnOffset,
                                                                    itemListFormat.VerticalPosition + yOffsetForPosition + printerVerticalOffset + lineCount * lineHeight,
                                                                    If(String.IsNullOrEmpty(itemListFormat.DefaultText), itemField.Value, itemListFormat.DefaultText),
                                                                    itemFontSize, itemFontStyle, itemFontWeight, itemFont))
          End If
          itemCount += 1
          If itemCount Mod 3 = 0 Then lineCount += 1
        Next

        ' Mark the end of the item list.
        If itemFields.Any() Then
          ' The printed text comes from the ItemEndOfList row's DefaultText. When that is empty,
          ' an empty string is passed.
          Dim endOfListText As String = ""
          Dim endOfListFormat As PositionFormatData = GetPositionAndFormattingDataByInstrumentTypeAndFieldName(instrument.InstrumentType, "ItemEndOfList")
          Dim endOfListFont As PrinterFont = If(Not String.IsNullOrEmpty(endOfListFormat.Font), CType(EnumExtensions.GetEnumFromString(endOfListFormat.Font, GetType(PrinterFont)), PrinterFont), PclCommands.DefaultProportionalFont())
          ' The marker's size comes from the ItemList row, as do its fixed-width choice, Pitch and
          ' horizontal and vertical base. Its font, style and weight come from the ItemEndOfList
          ' row.
          Dim endOfListFontSize As Integer = itemListFormat.FontSize
          If endOfListFontSize < 2 Then endOfListFontSize = 2
          If endOfListFontSize > 48 Then endOfListFontSize = 48
          Dim endOfListFontStyle As PrinterFontStyle = If(Not String.IsNullOrEmpty(endOfListFormat.FontStyle), CType(EnumExtensions.GetEnumFromString(endOfListFormat.FontStyle, GetType(PrinterFontStyle)), PrinterFontStyle), PclCommands.DefaultFontStyle())
          Dim endOfListFontWeight As PrinterFontWeight = If(Not String.IsNullOrEmpty(endOfListFormat.FontWeight), CType(EnumExtensions.GetEnumFromString(endOfListFormat.FontWeight, GetType(PrinterFontWeight)), PrinterFontWeight), PclCommands.DefaultFontWeight())
          If itemListFormat.IsFixedWidth Then
            fieldPclString.Append(PclCommands.PrintFixedText(itemListFormat.HorizontalPosition + printerHorizontalOffset,
                                                             itemListFormat.VerticalPosition + yOffsetForPosition + printerVerticalOffset + lineCount * lineHeight + 15,
                                                             If(String.IsNullOrEmpty(endOfListFormat.DefaultText), endOfListText, endOfListFormat.DefaultText),
                                                             endOfListFontSize, itemListFormat.Pitch, endOfListFontWeight))
          Else
            fieldPclString.Append(PclCommands.PrintProportionalText(itemListFormat.HorizontalPosition + printerHorizontalOffset,
                                                                    itemListFormat.VerticalPosition + yOffsetForPosition + printerVerticalOffset + lineCount * lineHeight + 15,
                                                                    If(String.IsNullOrEmpty(endOfListFormat.DefaultText), endOfListText, endOfListFormat.DefaultText),
                                                                    endOfListFontSize, endOfListFontStyle, endOfListFontWeight, endOfListFont))
          End If
        End If
      End If

      ' Print the MICR line.
      Dim serialNumberFormat As PositionFormatData = GetPositionAndFormattingDataByInstrumentTypeAndFieldName(instrument.InstrumentType, MicrSegmentType.SerialNumber.GetStringValue())
      ' The serial number is right-aligned: it starts the number's length plus 2 characters left
      ' of the configured position. A 6-digit number starts 75 × 8 = 600 dots to the left.
      fieldPclString.Append(PclCommands.PrintMicrText(serialNumberFormat.HorizontalPosition - micrCharacterWidthAt600DPI * (instrument.InstrumentNumber.Length + 2) + printerHorizontalOffset,
                                                      serialNumberFormat.VerticalPosition + yOffsetForPosition + printerVerticalOffset,
                                                      instrument.InstrumentNumber, MicrSegmentType.SerialNumber, printerType))
      Dim accountNumberFormat As PositionFormatData = GetPositionAndFormattingDataByInstrumentTypeAndFieldName(instrument.InstrumentType, MicrSegmentType.AccountNumber.GetStringValue())
      ' The account number and routing number start at their configured positions, each looked up
      ' by the MICR segment's string value.
      fieldPclString.Append(PclCommands.PrintMicrText(accountNumberFormat.HorizontalPosition + printerHorizontalOffset,
                                                      accountNumberFormat.VerticalPosition + yOffsetForPosition + printerVerticalOffset,
                                                      instrument.AccountNumber, MicrSegmentType.AccountNumber, printerType))
      Dim routingNumberFormat As PositionFormatData = GetPositionAndFormattingDataByInstrumentTypeAndFieldName(instrument.InstrumentType, MicrSegmentType.RoutingNumber.GetStringValue())
      fieldPclString.Append(PclCommands.PrintMicrText(routingNumberFormat.HorizontalPosition + printerHorizontalOffset,
                                                      routingNumberFormat.VerticalPosition + yOffsetForPosition + printerVerticalOffset,
                                                      instrument.RoutingNumber, MicrSegmentType.RoutingNumber, printerType))
    End If

    ' The header and raster-end commands are encoded as ASCII. The field text uses code page 1252
    ' so that Western accented characters in field values become single bytes.
    Dim initialPclBytes As Byte() = Encoding.ASCII.GetBytes(initialPclString.ToString())
    Dim finalPclBytes As Byte() = Encoding.ASCII.GetBytes(finalPclString.ToString())
    Dim fieldPclBytes As Byte() = Encoding.GetEncoding(1252).GetBytes(fieldPclString.ToString())

    ' Retrieve the imposed check image raster data.
    Dim rasterBytes As Byte() = GetRasterBytesByInstrumentType(instrument.InstrumentType, printedInstrument.IsVoid)

    ' The array is declared with the combined length minus 1, because Visual Basic array bounds
    ' give the last index, not the count.
    Dim pclData(initialPclBytes.Length +
                rasterBytes.Length +
                finalPclBytes.Length +
                fieldPclBytes.Length - 1) As Byte

    ' Assemble the final set of PCL commands
    Buffer.BlockCopy(initialPclBytes, 0, pclData, 0, initialPclBytes.Length)
    ' Each block is copied at the running sum of the lengths before it, keeping the header, image,
    ' raster end and text order in the buffer.
    Buffer.BlockCopy(rasterBytes, 0, pclData, initialPclBytes.Length, rasterBytes.Length)
    Buffer.BlockCopy(finalPclBytes, 0, pclData, initialPclBytes.Length + rasterBytes.Length, finalPclBytes.Length)
    Buffer.BlockCopy(fieldPclBytes, 0, pclData, initialPclBytes.Length + rasterBytes.Length + finalPclBytes.Length, fieldPclBytes.Length)

    printedInstrument.PclData = pclData

  End Sub

End Class
