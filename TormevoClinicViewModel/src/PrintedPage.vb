''' <summary>
''' Collects up to three instruments in distinct positions and assembles one page's PCL byte stream.
''' PclData builds an ASCII header from paper size, tray, resolution, an optional macro, line
''' spacing, margins and rotation. It appends each instrument's PclData in the order added, then
''' ends with a form feed. Set Tray before reading PclData. Set Job too, because the macro check
''' reads it whenever one instrument type is present.
''' </summary>
Public Class PrintedPage

    Private _printedInstruments As New List(Of PrintedInstrument)

    Public ReadOnly Property PrintedInstruments As List(Of PrintedInstrument)
        Get
            Return _printedInstruments
        End Get
    End Property

    Public Property Job As Job

    Public Property Tray As PrinterTray

    Public ReadOnly Property PclData As Byte()
        Get

            'Get the header
            Dim header As New Text.StringBuilder
            header.Append(PclCommands.PaperSize(PrinterPaperSize.Letter))
            header.Append(PclCommands.PrinterTray(Tray))
            header.Append(PclCommands.DocumentResolution(PrinterResolution.SixHundredDpi))
            ' A macro is only considered when every non-void instrument on the page shares one
            ' instrument type.
            If PrintedInstruments.Where(Function(item) item.IsVoid = False).Select(Function(item) item.Instrument.InstrumentType).Distinct().Count() = 1 Then
                ' With no macro mappings, or an empty list, no macro commands are written, and the
                ' header goes straight on to line spacing.
                If Me.Job.MacroMappings IsNot Nothing AndAlso Me.Job.MacroMappings.Any() Then
                    Dim numberOfInstruments As Integer

                    numberOfInstruments = PrintedInstruments.Where(Function(item) item.IsVoid = False).Count
                    Dim firstPrintedInstrument As PrintedInstrument = PrintedInstruments.Where(Function(item) item.IsVoid = False).FirstOrDefault
                    If firstPrintedInstrument IsNot Nothing Then


                        Dim firstInstrumentType As InstrumentType = firstPrintedInstrument.Instrument.InstrumentType
                        Dim macroMapping As MacroMap = Me.Job.MacroMappings.Where(Function(item) item.InstrumentType = firstInstrumentType AndAlso item.Tray = Tray AndAlso item.NumberOfInstruments = numberOfInstruments).FirstOrDefault
                        If macroMapping Is Nothing Then
                            macroMapping = Me.Job.MacroMappings.Where(Function(item) item.InstrumentType = firstInstrumentType AndAlso item.Tray = Tray).FirstOrDefault
                        End If
                        If macroMapping IsNot Nothing Then
                            ' The macro is defined before it is executed, so the execute command
                            ' refers to the macro ID just selected.
                            header.Append(PclCommands.DefineMacro(macroMapping.MacroId))
                            header.Append(PclCommands.ExecuteMacro)
                        End If
                    End If

                End If
            End If
            header.Append(PclCommands.LinesPerInch(PrinterLinesPerInch.Six))
            header.Append(PclCommands.TopMargin(0))
            header.Append(PclCommands.LeftMargin(0))
            header.Append(PclCommands.RasterRotateImage)
            Dim HEADER_BYTES As Byte() = Text.Encoding.ASCII.GetBytes(header.ToString)

            'Get the footer
            '' http://en.wikipedia.org/wiki/Printer_Command_Language#Form_feed_.28FF_hex.29
            Dim footer As New Text.StringBuilder
            footer.Append(PclCommands.FormFeed)
            Dim FOOTER_BYTES As Byte() = Text.Encoding.ASCII.GetBytes(footer.ToString)

            Dim byteArrayLength As Integer
            ' Void instruments are summed and copied too, so every item's PclData must be assigned
            ' before this property is read.
            byteArrayLength = _printedInstruments.Sum(Function(item) item.PclData.Length) + HEADER_BYTES.Length + FOOTER_BYTES.Length

            ' A VB array declaration gives the upper bound, not the length, hence the -1.
            Dim pageData(byteArrayLength - 1) As Byte

            Array.Copy(HEADER_BYTES, 0, pageData, 0, HEADER_BYTES.Length)

            Dim offset As Integer = HEADER_BYTES.Length
            ' Bytes follow insertion order, not the top, middle and bottom order of
            ' PrintedPosition.
            For Each item In _printedInstruments
                Array.Copy(item.PclData, 0, pageData, offset, item.PclData.Length)
                offset += item.PclData.Length
            Next


            ' The lengths sum exactly, so the footer starts right where the last instrument ends.
            ' For example, a 40-byte header, instruments of 100 and 120 bytes and a 1-byte footer
            ' give 261 bytes, with the footer at index 260.
            Array.Copy(FOOTER_BYTES, 0, pageData, pageData.Length - FOOTER_BYTES.Length, FOOTER_BYTES.Length)

            Return pageData
        End Get
    End Property

    Public Sub AddInstrument(ByVal printedInstrument As PrintedInstrument)

        If printedInstrument Is Nothing Then
            Throw New ArgumentNullException("printedInstrument")
        End If

        'The same position can't be added twice (top, middle or bottom)
        If _printedInstruments.Any(Function(item) item.PrintedPosition = printedInstrument.PrintedPosition) Then
            Throw New ArgumentException("Each instrument added to a page must have a unique position (top, middle, bottom)", "instrument")
        End If

        'Instruments per page can't exceed 3.
        If _printedInstruments.Count = 3 Then
            Throw New ArgumentException("Only 3 instruments can be added to a page", "instrument")
        End If

        _printedInstruments.Add(printedInstrument)

    End Sub

End Class
