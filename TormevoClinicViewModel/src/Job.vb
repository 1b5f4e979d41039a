' Builds one printer job from its printed pages. The header holds the exit sequence, the MICR
' unlock lines for the printer type and a reset. The pages follow in list order, and the footer
' adds the exit sequence and the relock lines. The byte array is rebuilt on every read of PclData.
Imports System.Text

Public Class Job
    Private _printedPages As New List(Of PrintedPage)

    Public ReadOnly Property PrintedPages() As List(Of PrintedPage)
        Get
            Return Me._printedPages
        End Get
    End Property
    Public Property PrinterType As PrinterType
    Public Property PrinterPassword As String
    Public Property MacroMappings As List(Of MacroMap)
    Public ReadOnly Property PclData As Byte()
        Get
            Dim sb As New StringBuilder()
            sb.Append(PclCommands.PclHeader(False))
            sb.Append(PclCommands.UnlockMicrResources(PrinterType, PrinterPassword))
            sb.Append(PclCommands.Reset())
            Dim headerBytes As Byte() = Encoding.ASCII.GetBytes(sb.ToString())

            Dim sb2 As New StringBuilder()
            sb2.Append(PclCommands.PclFooter())
            sb2.Append(PclCommands.LockMicrResources(PrinterType, PrinterPassword))
            Dim footerBytes As Byte() = Encoding.ASCII.GetBytes(sb2.ToString())

            ' The array is sized exactly. For example, a 30-byte header, pages of 100 and 200
            ' bytes and a 10-byte footer give 340 bytes, so the footer copy at the end meets the
            ' last page with no gap. With no pages the array holds only the header and footer.
            Dim totalLength As Integer = Me._printedPages.Sum(Function(item) item.PclData.Length) + headerBytes.Length + footerBytes.Length
            Dim bytes As Byte() = New Byte(totalLength - 1) {}

            Array.Copy(headerBytes, bytes, headerBytes.Length)
            Dim startLocation As Integer = headerBytes.Length

            For Each page As PrintedPage In Me._printedPages
                Array.Copy(page.PclData, 0, bytes, startLocation, page.PclData.Length)
                startLocation += page.PclData.Length
            Next

            Array.Copy(footerBytes, 0, bytes, bytes.Length - footerBytes.Length, footerBytes.Length)
            Return bytes
        End Get
    End Property

End Class
