' Shared functions build PCL and PJL command strings that callers concatenate into page and job
' streams; most start with the escape character and embed a formatted number or an enum's integer
' value. Text printers first place the cursor with absolute X and Y commands, then append a font
' selection and the raw text. MICR printing branches on the printer type to choose its font
' commands, and the unlock and lock functions bracket a job with printer-specific PJL resource
' lines. Coordinates are checked against 0 to 5100 across and 0 to 6600 down, a letter page in 600
' dpi units.
Imports Tormevo.Core.Extensions
Imports System.Text

Public Class PclCommands
    ''' <summary>
    ''' These are the fallbacks for the shorter PrintProportionalText and PrintFixedText overloads.
    ''' Their enum values end up as numeric fields in the font selection command.
    ''' </summary>
    Private Const _defaultProportionalFont As PrinterFont = PrinterFont.Arial
    Private Const _defaultFixedFont As PrinterFont = PrinterFont.Courier
    Private Const _defaultFixedFontPitch As Integer = 8
    Private Const _defaultFontSize As Integer = 10
    Private Const _defaultFontStyle As PrinterFontStyle = PrinterFontStyle.Upright
    Private Const _defaultFontWeight As PrinterFontWeight = PrinterFontWeight.Medium

    Public Shared Function DefaultProportionalFont() As PrinterFont
        Return _defaultProportionalFont
    End Function

    Public Shared Function DefaultFontStyle() As PrinterFontStyle
        Return _defaultFontStyle
    End Function

    Public Shared Function DefaultFontWeight() As PrinterFontWeight
        Return _defaultFontWeight
    End Function
    ''' <summary>
    ''' This value prefixes every command built here except FormFeed, the PJL lines and the MICR
    ''' number itself.
    ''' </summary>
    Public Shared ReadOnly Property EscapeCharacter As String
        Get
            Return Chr(27)
        End Get
    End Property
    Public Shared ReadOnly Property Null As String
        Get
            Return Chr(0)
        End Get
    End Property
#Region "Class Strings"
    ''' <summary>
    ''' In these error strings, {0} receives the rejected position. The callers themselves accept 0
    ''' through the limit inclusive.
    ''' </summary>
    Public Shared ReadOnly m_VerticalPositionErrorString As String = "Vertical position was {0}. Vertical position must be greater " &
                                                                      "than zero and less than 6,600 (11 inches @ 600 dpi)."
    Public Shared ReadOnly m_HorizontalPositionErrorString As String = "Horizontal position was {0}. Horizontal position must be greater " &
                                                                       "than zero and less than or equal to 5,100 (8.5 inches @ 600dpi)"
#End Region
    ''' <summary>
    ''' The job opens with the exit sequence; when asked, a PJL line then switches the printer to
    ''' PCL. Job.PclData passes False, so its header omits that line.
    ''' </summary>
    Public Shared Function PclHeader(ByVal includePclLanguageIdentifier As Boolean) As String
        Dim cmd As String = EscapeCharacter & "%-12345X"
        If includePclLanguageIdentifier Then cmd &= "@PJL ENTER LANGUAGE = PCL" & vbLf 'This is a line feed character \n (0xA)
        Return cmd
    End Function

    ''' <summary>
    ''' The footer uses the same sequence as the header, so a job is bracketed by a matching pair.
    ''' </summary>
    Public Shared Function PclFooter() As String
        Return EscapeCharacter & "%-12345X"
    End Function
    ''' <summary>
    ''' This is the printer reset. Job.PclData sends it after the unlock lines, so the pages start
    ''' from default settings.
    ''' </summary>
    Public Shared Function Reset() As String
        Return EscapeCharacter & "E"
    End Function
    ''' <summary>
    ''' Only the two named printer types get PJL lines, and both emit the same pair: first declare
    ''' the flash resource with the password, then mark the job as MICR. Any other type yields an
    ''' empty string. The password is placed verbatim between double quotes on a single line, so it
    ''' must contain no quote or line feed.
    ''' </summary>
    Public Shared Function UnlockMicrResources(ByVal printerType As PrinterType, ByVal password As String) As String
        Dim cmd As String = String.Empty
        Select Case printerType
            Case PrinterType.SourceTechnologiesST9530
                cmd &= "@PJL LDECLARE LRESOURCE:""flash:"" LRWLOCK=""" & password & """" & vbLf
                cmd &= "@PJL MICRJOB" & vbLf
            Case PrinterType.TroyHPLaserJetP3015
                cmd &= "@PJL LDECLARE LRESOURCE:""flash:"" LRWLOCK=""" & password & """" & vbLf
                cmd &= "@PJL MICRJOB" & vbLf
            Case Else
                cmd &= String.Empty
        End Select
        Return cmd
    End Function
    ''' <summary>
    ''' Only the SourceTechnologies type emits a line. The Troy case is empty and adds nothing, just
    ''' like the Else case, because Visual Basic Select cases do not fall through.
    ''' </summary>
    Public Shared Function LockMicrResources(ByVal printerType As PrinterType, ByVal password As String) As String
        Dim cmd As String = String.Empty
        Select Case printerType
            Case PrinterType.SourceTechnologiesST9530
                cmd &= "@PJL LDELETEPASSWORD LRESOURCE:""flash:""" & vbLf
            Case PrinterType.TroyHPLaserJetP3015
            Case Else
                cmd &= String.Empty
        End Select
        Return cmd
    End Function
    ''' <summary>
    ''' The macroId is inserted verbatim; for example, "5" gives escape &amp;f5Y.
    ''' </summary>
    Public Shared Function DefineMacro(ByVal macroId As String) As String
        Return EscapeCharacter & String.Format("&f{0}Y", macroId)
    End Function
    ''' <summary>
    ''' This takes no id and acts on the macro id set most recently, so DefineMacro must come first.
    ''' </summary>
    Public Shared Function ExecuteMacro() As String
        Return EscapeCharacter & "&f3X"
    End Function

    ''' <summary>
    ''' The enum's integer value becomes the parameter, so the enum numbering must match what the
    ''' printer expects.
    ''' </summary>
    Public Shared Function RasterStart(ByVal location As PrinterRasterStartLocation) As String
        Return EscapeCharacter & String.Format("*r{0}A", Convert.ToInt32(location))
    End Function

    ''' <summary>
    ''' Passing True emits *rC and passing False emits *rB.
    ''' </summary>
    Public Shared Function RasterEnd(ByVal reset As Boolean) As String
        Return EscapeCharacter & If(reset, "*rC", "*rB")
    End Function

    Public Shared Function RasterRotateImage() As String
        Return EscapeCharacter & "*r0F"
    End Function

    ''' <summary>
    ''' Both arguments accept 0 through the limit inclusive. For example, 5100 by 300 gives escape
    ''' *r5100S followed by escape *r300T.
    ''' </summary>
    Public Shared Function RasterImageWidthAndHeight(ByVal width As Integer, ByVal height As Integer) As String
        If width < 0 OrElse width > 5100 Then Throw New ArgumentException("Width must be greater than zero and less than 5,100 (8.5 inches @ 600dpi)", NameOf(width))
        If height < 0 OrElse height > 6600 Then Throw New ArgumentException("Height must be greater than zero and less than 6,600 (11 inches @ 600 dpi)", NameOf(height))

        Dim cmd As String = String.Empty
        cmd = cmd & EscapeCharacter
        cmd = cmd & String.Format("*r{0}S", width)

        cmd = cmd & EscapeCharacter
        cmd = cmd & String.Format("*r{0}T", height)

        Return cmd
    End Function

    Public Shared Function RasterResolution(ByVal resolution As PrinterResolution) As String
        Return EscapeCharacter & String.Format("*t{0}R", Convert.ToInt32(resolution))
    End Function

    Public Shared Function RasterMoveLines(ByVal rasterLinesToMove As Integer) As String
        Return EscapeCharacter & String.Format("*b{0}Y", rasterLinesToMove)
    End Function

    Public Shared Function SetRasterCompression(ByVal compression As PclCompressionType) As String
        Return EscapeCharacter & String.Format("*b{0}M", Convert.ToInt32(compression))
    End Function

    ''' <summary>
    ''' This emits only the announced byte count; the caller must append exactly that many data
    ''' bytes next, as BuildBlankImagePcl does with 655.
    ''' </summary>
    Public Shared Function RasterData(ByVal numberOfBytes As Integer) As String
        Return EscapeCharacter & String.Format("*b{0}W", numberOfBytes.ToString())
    End Function

    'I will hard code this blank raster image
    'This will build a blank raster image in PCL that is 1/2 inch tall and 8 1/2 inches wide
    Public Shared Function BuildBlankImagePcl() As Byte()
        ' The array is 8912 bytes laid out at hard-coded offsets: the compression command from 0,
        ' the transfer command from 5, rows from 12 to 659, a seven-byte row at 660 to 666, and a
        ' repeated block from 667 to 8911. Changing any length means shifting every later offset.
        ' Offset 5 assumes the compression command is five bytes, which holds while the enum value
        ' is one digit.
        Dim bytes As Byte() = New Byte(8911) {}

        'Set data compression to delta row compression
        Dim dataCompressionBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(SetRasterCompression(PclCompressionType.DeltaRowCompression))

        'Copy the bytes for the data compression into the main array
        Array.Copy(dataCompressionBytes, bytes, dataCompressionBytes.Length)


        'Set the bytes to transfer
        Dim bytesToTransferBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(RasterData(655))
        ' The number 655 equals 72 rows of 9 bytes plus the 7-byte row copied at 660 (648 + 7), so
        ' the announced count covers exactly those bytes. The rows start at 12 because escape
        ' *b655W is seven bytes written from offset 5.
        Array.Copy(bytesToTransferBytes, 0, bytes, 5, bytesToTransferBytes.Length)

        ' The rows land at offsets 12, 21 and so on up to 651, so the last one ends at 659.
        For y = 0 To 71
            Dim rasterLine As Byte() = New Byte() {224, 0, 0, 0, 0, 0, 0, 0, 0}
            Array.Copy(rasterLine, 0, bytes, 12 + (y * 9), rasterLine.Length)
        Next

        'Image number 4, 4 bits of color information to finish all but 6 bits of the line
        Dim rasterData3 As Byte() = New Byte() {160, 0, 0, 0, 0, 0, 0}
        Array.Copy(rasterData3, 0, bytes, 660, rasterData3.Length)
        'Copy in the next 5 bytes

        For i As Integer = 0 To 1648
            Dim rasterData4 = New Byte() {27, &H2A, &H62, 48, 87}
            Array.Copy(rasterData4, 0, bytes, 667 + (i * 5), rasterData4.Length)
        Next

        Return bytes
    End Function
    'Inches to Pcl 600 DPI = 1(Inch) / (1 / 600) = 600

    'Start PCl Commands

    Public Shared Function PaperSize(ByVal size As PrinterPaperSize) As String
        ' The enum's integer value is written straight into the command with no range check, as in
        ' PrinterTray below.
        Return EscapeCharacter & String.Format("&l{0}A", Convert.ToInt32(size))
    End Function
    Public Shared Function PrinterTray(ByVal tray As PrinterTray) As String
        Return EscapeCharacter & String.Format("&l{0}H", Convert.ToInt32(tray))
    End Function

    ''' <summary>
    ''' The index is formatted as given, with no range check.
    ''' </summary>
    Public Shared Function VerticalMotionIndex(ByVal index As Integer) As String
        Return EscapeCharacter & String.Format("&l{0}C", index.ToString())
    End Function
    Public Shared Function LinesPerInch(ByVal lpi As PrinterLinesPerInch) As String
        Return EscapeCharacter & String.Format("&l{0}D", Convert.ToInt32(lpi))
    End Function
    Public Shared Function DocumentResolution(ByVal dpi As PrinterResolution) As String
        Return EscapeCharacter & String.Format("&u{0}D", Convert.ToInt32(dpi))
    End Function
    Public Shared Function TopMargin(ByVal line As Integer) As String
        ' Margins are counted in lines, so the physical offset depends on the line spacing
        ' currently set by LinesPerInch or VerticalMotionIndex.
        If line < 0 OrElse line > 132 Then Throw New ArgumentException("Line must be greater than zero and less than or equal to 132 (11 inches @ 12 lpi)", NameOf(line))
        Return EscapeCharacter & String.Format("&l{0}E", line)
    End Function


    Public Shared Function LeftMargin(ByVal column As Integer) As String
        ' Margins are counted in columns, so the physical offset depends on the current horizontal
        ' spacing.
        If column < 0 OrElse column > 170 Then Throw New ArgumentException("Left margin column must be greater than zero and less than or equal to 170 (8 inches @ approximately 20 characters/inch)", NameOf(column))
        Return EscapeCharacter & String.Format("&a{0}L", column)
    End Function


    Public Shared Function FormFeed() As String
        ' This is the plain form-feed control character with no escape prefix; it ejects the
        ' current page.
        Return Chr(12)
    End Function


    ''' <summary>
    ''' X is always emitted before Y. For example, (600, 1200) yields escape *p600X then escape
    ''' *p1200Y, which is one inch across and two down in 600 dpi units.
    ''' </summary>
    Public Shared Function AbsoluteCursorPosition(ByVal horizontalPosition As Integer, ByVal verticalPosition As Integer) As String
        If horizontalPosition < 0 OrElse horizontalPosition > 5100 Then Throw New ArgumentException(String.Format(m_HorizontalPositionErrorString, horizontalPosition), NameOf(horizontalPosition))
        If verticalPosition < 0 OrElse verticalPosition > 6600 Then Throw New ArgumentException(String.Format(m_VerticalPositionErrorString, verticalPosition), NameOf(verticalPosition))

        Dim cmd As String = String.Empty
        cmd = cmd & EscapeCharacter
        cmd = cmd & String.Format("*p{0}X", horizontalPosition)

        cmd = cmd & EscapeCharacter
        cmd = cmd & String.Format("*p{0}Y", verticalPosition)

        Return cmd
    End Function

    ''' <summary>
    ''' Each shorter overload fills in defaults and forwards to the seven-argument form, which alone
    ''' validates its input.
    ''' </summary>
    Public Shared Function PrintProportionalText(ByVal horizontalPosition As Integer, ByVal verticalPosition As Integer, ByVal text As String) As String
        Return PrintProportionalText(horizontalPosition, verticalPosition, text, _defaultFontSize, DefaultFontStyle, DefaultFontWeight, _defaultProportionalFont)
    End Function
    Public Shared Function PrintProportionalText(ByVal horizontalPosition As Integer, ByVal verticalPosition As Integer, ByVal text As String, ByVal fontSize As Integer) As String
        Return PrintProportionalText(horizontalPosition, verticalPosition, text, fontSize, DefaultFontStyle, DefaultFontWeight, _defaultProportionalFont)
    End Function
    Public Shared Function PrintProportionalText(ByVal horizontalPosition As Integer, ByVal verticalPosition As Integer, ByVal text As String, ByVal fontSize As Integer, ByVal fontStyle As PrinterFontStyle, ByVal fontWeight As PrinterFontWeight) As String
        Return PrintProportionalText(horizontalPosition, verticalPosition, text, fontSize, fontStyle, fontWeight, _defaultProportionalFont)
    End Function
    Public Shared Function PrintProportionalText(ByVal horizontalPosition As Integer, ByVal verticalPosition As Integer, ByVal text As String, ByVal fontSize As Integer, ByVal fontStyle As PrinterFontStyle, ByVal fontWeight As PrinterFontWeight, ByVal font As PrinterFont) As String
        ' Any failed check throws before a string is built, so callers get either a complete
        ' command or nothing.
        If horizontalPosition < 0 OrElse horizontalPosition > 5100 Then Throw New ArgumentException(String.Format(m_HorizontalPositionErrorString, horizontalPosition), NameOf(horizontalPosition))
        If verticalPosition < 0 OrElse verticalPosition > 6600 Then Throw New ArgumentException(String.Format(m_VerticalPositionErrorString, verticalPosition), NameOf(verticalPosition))
        If fontSize < 2 OrElse fontSize > 100 Then Throw New ArgumentException("Font size must be between 2 and 100", NameOf(fontSize))

        Dim cmd As String = String.Empty
        cmd = cmd & EscapeCharacter
        cmd = cmd & String.Format("*p{0}X", horizontalPosition)

        cmd = cmd & EscapeCharacter
        cmd = cmd & String.Format("*p{0}Y", verticalPosition)

        ' The font uses the Latin-1 symbol set and proportional spacing, with pitch passed as 0
        ' because a proportional font is chosen by height here.
        cmd = cmd & BuildFontDescription(PrinterSymbolSet.ISO88591Latin1, False, 0, fontSize, fontStyle, fontWeight, font)
        ' The text is appended unchanged and prints in the font just selected; nothing in it is
        ' encoded.
        cmd = cmd & text

        Return cmd
    End Function
    Public Shared Function PrintFixedText(ByVal horizontalPosition As Integer, ByVal verticalPosition As Integer, ByVal text As String) As String
        ' The fixed-text overloads chain the same way, with the six-argument form doing the
        ' validation.
        Return PrintFixedText(horizontalPosition, verticalPosition, text, _defaultFontSize, _defaultFixedFontPitch, DefaultFontWeight)
    End Function
    Public Shared Function PrintFixedText(ByVal horizontalPosition As Integer, ByVal verticalPosition As Integer, ByVal text As String, ByVal fontSize As Integer, ByVal pitch As Integer) As String
        Return PrintFixedText(horizontalPosition, verticalPosition, text, fontSize, pitch, _defaultFontWeight)
    End Function

    Public Shared Function PrintFixedText(ByVal horizontalPosition As Integer, ByVal verticalPosition As Integer, ByVal text As String, ByVal fontSize As Integer, ByVal pitch As Integer, ByVal fontWeight As PrinterFontWeight) As String
        If horizontalPosition < 0 OrElse horizontalPosition > 5100 Then Throw New ArgumentException(String.Format(m_HorizontalPositionErrorString, horizontalPosition), NameOf(horizontalPosition))
        If verticalPosition < 0 OrElse verticalPosition > 6600 Then Throw New ArgumentException(String.Format(m_VerticalPositionErrorString, verticalPosition), NameOf(verticalPosition))
        If fontSize < 2 OrElse fontSize > 100 Then Throw New ArgumentException("Font size must be between 2 and 100", NameOf(fontSize))

        Dim cmd As String = String.Empty
        cmd = cmd & EscapeCharacter
        cmd = cmd & String.Format("*p{0}X", horizontalPosition)
        cmd = cmd & EscapeCharacter
        cmd = cmd & String.Format("*p{0}Y", verticalPosition)

        ' The style is forced upright and the font to Courier, so only pitch, size and weight vary
        ' between calls.
        cmd = cmd & BuildFontDescription(PrinterSymbolSet.ISO88591Latin1, True, pitch, fontSize, PrinterFontStyle.Upright, fontWeight, _defaultFixedFont)
        cmd = cmd & text
        Return cmd
    End Function

    ''' <summary>
    ''' Each segment wraps the number in letters: a serial number of 123 becomes O123O, an account
    ''' number of 456 becomes 456O, and a routing number of 789 becomes T789T. Any other segment
    ''' type leaves micrNumber empty, so only the cursor and font commands remain. Printer types
    ''' other than the two named ones get no MICR font commands.
    ''' </summary>
    Public Shared Function PrintMicrText(ByVal horizontalPosition As Integer,
                                         ByVal verticalPosition As Integer,
                                         ByVal number As String,
                                         ByVal micrSegmentType As MicrSegmentType,
                                         ByVal printerType As PrinterType) As String
        If horizontalPosition < 0 OrElse horizontalPosition > 5100 Then Throw New ArgumentException(String.Format(m_HorizontalPositionErrorString, horizontalPosition), NameOf(horizontalPosition))
        If verticalPosition < 0 OrElse verticalPosition > 6600 Then Throw New ArgumentException(String.Format(m_VerticalPositionErrorString, verticalPosition), NameOf(verticalPosition))


        Dim cmd As String = String.Empty
        Dim micrNumber As String = String.Empty

        Select Case (micrSegmentType)
            Case MicrSegmentType.SerialNumber
                micrNumber = "O" & number & "O"
            Case MicrSegmentType.AccountNumber
                micrNumber = number & "O"
            Case MicrSegmentType.RoutingNumber
                micrNumber = "T" & number & "T"
        End Select

        cmd &= EscapeCharacter
        cmd &= String.Format("*p{0}X", horizontalPosition)

        cmd &= EscapeCharacter
        cmd &= String.Format("*p{0}Y", verticalPosition)

        ' The two printer types select the MICR font differently but share the same column
        ' spacing. BuildMicrFontDescription returns text only for the Troy type.
        Select Case (printerType)
            Case PrinterType.SourceTechnologiesST9530
                cmd &= SetPrimaryFont("30802")
                cmd &= SetHorizontalColumnSpacing(15)
            Case PrinterType.TroyHPLaserJetP3015
                cmd &= PrimaryFontSymbolSet(0)
                cmd &= BuildMicrFontDescription(printerType)
                cmd &= SetHorizontalColumnSpacing(15)
        End Select

        cmd &= micrNumber

        ' This command is appended after the number on every path, even when no MICR font was
        ' selected.
        cmd &= PrimarySecondaryFontRequestedValueAttribute(3)
        Return cmd

    End Function

    ''' <summary>
    ''' This function and the next three each emit a single command with the argument formatted in
    ''' unchanged; none of them checks its range.
    ''' </summary>
    Public Shared Function SetPrimaryFont(ByVal fontId As String) As String
        Return EscapeCharacter & String.Format("({0}X", fontId)
    End Function

    Public Shared Function PrimaryFontSymbolSet(ByVal symbolSetId As Integer) As String
        Return EscapeCharacter & String.Format("({0}Q", symbolSetId)
    End Function


    Public Shared Function SetHorizontalColumnSpacing(ByVal hmi As Integer) As String
        Return EscapeCharacter & String.Format("&k{0}H", hmi)
    End Function

    Public Shared Function PrimarySecondaryFontRequestedValueAttribute(ByVal attribute As Integer) As String
        Return EscapeCharacter & String.Format("({0}@", attribute)
    End Function

    Private Shared Function BuildFontDescription(ByVal symbols As PrinterSymbolSet, ByVal fixedWidth As Boolean, ByVal pitch As Integer, ByVal fontSize As Integer, ByVal fontStyle As PrinterFontStyle, ByVal fontWeight As PrinterFontWeight, ByVal font As PrinterFont) As String
        ' The description is two commands: the symbol set from the enum's string value through the
        ' GetStringValue extension, then one combined selection. For example, proportional text at
        ' pitch 0 and size 10 gives (s1p0h10v, followed by the style, weight and typeface numbers
        ' and a closing T.
        Dim cmd As String = EscapeCharacter & String.Format("({0}", symbols.GetStringValue())
        cmd = cmd & EscapeCharacter & String.Format("(s{0}p{1}h{2}v{3}s{4}b{5}T", If(fixedWidth, "0", "1"), pitch, fontSize, Convert.ToInt32(fontStyle), Convert.ToInt32(fontWeight), Convert.ToInt32(font))
        Return cmd
    End Function
    Private Shared Function BuildMicrFontDescription(ByVal printerType As PrinterType) As String
        Dim cmd As String = String.Empty

        Select Case (printerType)
            Case PrinterType.SourceTechnologiesST9530
            Case PrinterType.TroyHPLaserJetP3015
                ' This fixed description is used only for the Troy type; every other type gets an
                ' empty string.
                cmd = cmd & EscapeCharacter & "(s1p12v0s0b0T"
            Case Else
        End Select
        Return cmd


    End Function

End Class
