''' <summary>
''' Sends print jobs straight to a Windows printer (raw PCL or text through the spooler) and prints
''' or opens document files through the program registered for them.
''' </summary>
Public Class RawPrinterHelper

    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
    Private Class DOCINFO
        Public pDocName As String
        Public pOutputFile As String
        Public pDataType As String
    End Class

    Private Declare Unicode Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterW" (ByVal pPrinterName As String, ByRef hPrinter As IntPtr, ByVal pDefault As IntPtr) As Boolean
    Private Declare Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean
    Private Declare Unicode Function StartDocPrinter Lib "winspool.drv" Alias "StartDocPrinterW" (ByVal hPrinter As IntPtr, ByVal Level As Integer, <System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStruct)> ByVal pDocInfo As DOCINFO) As Boolean
    Private Declare Function EndDocPrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean
    Private Declare Function StartPagePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean
    Private Declare Function EndPagePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean
    Private Declare Function WritePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr, ByVal pBytes As Byte(), ByVal dwCount As Integer, ByRef dwWritten As Integer) As Boolean

    ''' <summary>
    ''' Spools Bytes unchanged (RAW) to the printer as one document of one page. False when the
    ''' printer can't be opened or takes fewer bytes than sent.
    ''' </summary>
    Public Shared Function SendBytesToPrinter(ByVal PrinterName As String, ByVal Bytes As Byte(), ByVal DocumentName As String) As Boolean
        Dim hPrinter As IntPtr
        If Not OpenPrinter(PrinterName, hPrinter, IntPtr.Zero) Then Return False
        Dim Written As Integer = 0
        Try
            If StartDocPrinter(hPrinter, 1, New DOCINFO With {.pDocName = DocumentName, .pDataType = "RAW"}) Then
                If StartPagePrinter(hPrinter) Then
                    WritePrinter(hPrinter, Bytes, Bytes.Length, Written)
                    EndPagePrinter(hPrinter)
                End If
                EndDocPrinter(hPrinter)
            End If
        Finally
            ClosePrinter(hPrinter)
        End Try
        Return Written = Bytes.Length
    End Function

    ''' <summary>
    ''' Spools Text (printer commands included) as single-byte characters.
    ''' </summary>
    Public Shared Function SendStringToPrinter(ByVal PrinterName As String, ByVal Text As String) As Boolean
        Return SendBytesToPrinter(PrinterName, System.Text.Encoding.Default.GetBytes(Text), "Tormevo Document")
    End Function

    ''' <summary>
    ''' Prints the file with the program registered for its type, on PrinterName or, when Nothing,
    ''' on the default printer.
    ''' </summary>
    Public Shared Sub PrintFile(ByVal FileName As String, ByVal PrinterName As String)
        Dim Info As New ProcessStartInfo(FileName) With {.UseShellExecute = True, .CreateNoWindow = True, .WindowStyle = ProcessWindowStyle.Hidden}
        If PrinterName Is Nothing Then
            Info.Verb = "print"
        Else
            Info.Verb = "printto"
            Info.Arguments = """" & PrinterName & """"
        End If
        Process.Start(Info)
    End Sub

    ''' <summary>
    ''' Opens the file in the program registered for its type, where the user prints it.
    ''' </summary>
    Public Shared Sub OpenToPrintDocument(ByVal FileName As String)
        Process.Start(New ProcessStartInfo(FileName) With {.UseShellExecute = True})
    End Sub
End Class
