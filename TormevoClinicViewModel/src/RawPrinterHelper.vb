''' <summary>
''' Sends print jobs straight to a Windows printer (the spooler's RAW data type, for PCL food
''' instruments and checks) and hands documents to the program registered to print them.
''' </summary>
Public NotInheritable Class RawPrinterHelper

    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
    Private Class DOCINFO
        Public pDocName As String
        Public pOutputFile As String
        Public pDataType As String
    End Class

    <System.Runtime.InteropServices.DllImport("winspool.drv", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)>
    Private Shared Function OpenPrinter(PrinterName As String, ByRef Printer As IntPtr, Defaults As IntPtr) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("winspool.drv", SetLastError:=True)>
    Private Shared Function ClosePrinter(Printer As IntPtr) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("winspool.drv", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)>
    Private Shared Function StartDocPrinter(Printer As IntPtr, Level As Integer, <System.Runtime.InteropServices.In> DocInfo As DOCINFO) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("winspool.drv", SetLastError:=True)>
    Private Shared Function EndDocPrinter(Printer As IntPtr) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("winspool.drv", SetLastError:=True)>
    Private Shared Function StartPagePrinter(Printer As IntPtr) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("winspool.drv", SetLastError:=True)>
    Private Shared Function EndPagePrinter(Printer As IntPtr) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("winspool.drv", SetLastError:=True)>
    Private Shared Function WritePrinter(Printer As IntPtr, Bytes As Byte(), Count As Integer, ByRef Written As Integer) As Boolean
    End Function

    Private Sub New()
    End Sub

    ''' <summary>Sends the bytes to the printer as one RAW document; False when the spooler refused it.</summary>
    Public Shared Function SendBytesToPrinter(PrinterName As String, Bytes As Byte(), DocumentName As String) As Boolean
        Dim printer As IntPtr
        If Not OpenPrinter(PrinterName, printer, IntPtr.Zero) Then Return False
        Try
            If Not StartDocPrinter(printer, 1, New DOCINFO With {.pDocName = DocumentName, .pDataType = "RAW"}) Then Return False
            Try
                Dim written As Integer
                Return StartPagePrinter(printer) AndAlso WritePrinter(printer, Bytes, Bytes.Length, written) AndAlso EndPagePrinter(printer) AndAlso written = Bytes.Length
            Finally
                EndDocPrinter(printer)
            End Try
        Finally
            ClosePrinter(printer)
        End Try
    End Function

    ''' <summary>Sends the text (printer commands included) as one RAW document, one byte per character.</summary>
    Public Shared Function SendStringToPrinter(PrinterName As String, Text As String) As Boolean
        Return SendBytesToPrinter(PrinterName, Text.ToCharArray().Select(Function(c) CByte(AscW(c) And &HFF)).ToArray(), "Document")
    End Function

    ''' <summary>Prints the file with the program registered for it, on the printer (Nothing: the default printer).</summary>
    Public Shared Sub PrintFile(FileName As String, PrinterName As String)
        Dim start As New ProcessStartInfo(FileName) With {.UseShellExecute = True, .CreateNoWindow = True, .WindowStyle = ProcessWindowStyle.Hidden}
        If String.IsNullOrEmpty(PrinterName) Then
            start.Verb = "print"
        Else
            start.Verb = "printto"
            start.Arguments = """" & PrinterName & """"
        End If
        Process.Start(start)
    End Sub

    ''' <summary>Opens the document in the program registered for it, where the user prints it.</summary>
    Public Shared Sub OpenToPrintDocument(FileName As String)
        Process.Start(New ProcessStartInfo(FileName) With {.UseShellExecute = True})
    End Sub

End Class
