Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO.TextFieldParser
Imports System.Xml

Public NotInheritable Class File
    Private Shared _exists As Boolean
    ''' <summary>
    ''' The private constructor keeps callers from creating instances, so every member is used
    ''' through the class name.
    ''' </summary>
    Private Sub New()

    End Sub
    Public Shared Property Exists(p1 As String) As Boolean
        Get
            Return _exists
        End Get
        Set(value As Boolean)
            _exists = value
        End Set
    End Property
    ''' <summary>
    ''' Reads String data from a flat text file. Each lines is stored in a List(Of String). 
    ''' This function does not convert the file data into a Data Table.
    ''' </summary>
    ''' <param name="FilePath">String value. Path of the File to be read minimum length is 1 for FilePath argument.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReadTextFile(FilePath As String) As List(Of String)

        Dim FileData As New List(Of String)
        Dim fileReader As System.IO.StreamReader

        ' A null or empty path throws before any file is opened.
        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentNullException("FileName cannot be nothing.")

        fileReader = My.Computer.FileSystem.OpenTextFileReader(FilePath)
        While Not fileReader.EndOfStream
            FileData.Add(fileReader.ReadLine)
        End While
        fileReader.Close()
        Return FileData
    End Function
    ''' <summary>
    ''' Reads the data from a CSV File into a List(Of List(Of String)). 
    ''' This function does not convert the file data into a Data Table.
    ''' </summary>
    ''' <param name="FilePath">String value. Path of the File to be read minimum length is 1 for FilePath argument.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReadCSVFile(FilePath As String) As List(Of List(Of String))
        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentNullException("FileName cannot be nothing.")
        Return ReadDelimitedFile(FilePath, ",")
    End Function
    ''' <summary>
    ''' Reads a CSV file and returns a data table
    ''' </summary>
    ''' <param name="FilePath">FilePath of the CSV File to be read</param>
    ''' <param name="FormatDefinition">XML Document containing the format definition of the file</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReadCSVFile(FilePath As String, FormatDefinition As XmlDocument) As DataTable
        Dim Data As New DataTable(Path.GetFileNameWithoutExtension(FilePath))
        Dim col As DataColumn
        Dim i As Integer = 1
        Dim ColumnIndex As Integer = 0
        Dim FileContent As List(Of List(Of String))
        Dim dtTempRow As DataRow
        Dim strDateFormat As String
        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentNullException("FileName cannot be nothing.")
        Dim FileBuilder As New FileBuilder(FilePath, FormatDefinition)

        'Validate the Format Defintion 
        FileBuilder.ValidateXmlFormatDefinition()

        For Each dtCol As XmlNode In FormatDefinition.SelectNodes("FormatDefinition/Content/Columns/Column")
            col = New DataColumn("Column" & i.ToString)
            If Not dtCol.Attributes("Name") Is Nothing Then
                col.ColumnName = dtCol.Attributes("Name").Value
            Else
                col.ColumnName = "Column" & i.ToString
            End If
            ' Every Column node must carry a DataType attribute. A value not listed below leaves
            ' the column at the DataColumn default type, which is String.
            Select Case dtCol.Attributes("DataType").Value
                Case "String"
                    col.DataType = GetType(String)
                Case "Integer"
                    col.DataType = GetType(Integer)
                Case "Long"
                    col.DataType = GetType(Long)
                Case "Decimal"
                    col.DataType = GetType(Decimal)
                Case "Single"
                    col.DataType = GetType(Single)
                Case "Double"
                    col.DataType = GetType(Double)
                Case "DateTime"
                    col.DataType = GetType(DateTime)
            End Select

            Data.Columns.Add(col)
            i += 1
        Next dtCol

        ' Every line is converted, the first one included. A header line in a file with non-String
        ' columns therefore fails conversion.
        FileContent = ReadCSVFile(FilePath)
        For Each FileContentRow As List(Of String) In FileContent
            ColumnIndex = 0
            dtTempRow = Data.NewRow
            For Each FileContentColumn As String In FileContentRow
                ' Fields are matched to columns by position. A row with more fields than columns
                ' throws on Columns.Item. A row with fewer fields leaves the remaining cells as
                ' DBNull.
                Select Case Data.Columns.Item(ColumnIndex).DataType.ToString
                    Case "System.String"
                        dtTempRow.Item(ColumnIndex) = FileContentColumn
                    Case "System.Int32"
                        ' Convert parses with the current culture. An empty or non-numeric field
                        ' throws FormatException, and an out-of-range value throws
                        ' OverflowException.
                        dtTempRow.Item(ColumnIndex) = Convert.ToInt32(FileContentColumn)
                    Case "System.Int64"
                        dtTempRow.Item(ColumnIndex) = Convert.ToInt64(FileContentColumn)
                    Case "System.Decimal"
                        dtTempRow.Item(ColumnIndex) = Convert.ToDecimal(FileContentColumn)
                    Case "System.Single"
                        dtTempRow.Item(ColumnIndex) = Convert.ToSingle(FileContentColumn)
                    Case "System.Double"
                        dtTempRow.Item(ColumnIndex) = Convert.ToDouble(FileContentColumn)
                    Case "System.DateTime"
                        ' Every DateTime column needs a Format attribute. It is looked up by the
                        ' column's position on each field.
                        strDateFormat = FormatDefinition.SelectNodes("FormatDefinition/Content/Columns/Column").Item(ColumnIndex).Attributes("Format").Value
                        ' The value must match strDateFormat exactly under the application
                        ' culture, otherwise FormatException is thrown.
                        dtTempRow.Item(ColumnIndex) = DateTime.ParseExact(FileContentColumn, strDateFormat, My.Application.Culture)
                End Select
                ColumnIndex += 1
            Next

            Data.Rows.Add(dtTempRow)
        Next

        Return Data
    End Function
    ''' <summary>
    ''' Reads the data from a delimited file. Does not convert the file data into a Data Table.
    ''' </summary>
    ''' <param name="FilePath">String value. Path of the File to be read minimum length is 1 for FilePath argument.</param>
    ''' <param name="Delimiter">The Delimiter used to separate each Field in the File to be read.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReadDelimitedFile(FilePath As String, Delimiter As String) As List(Of List(Of String))
        Dim FileContent As New List(Of List(Of String))
        Dim CurrentLine As List(Of String)
        Dim CurrentFields() As String
        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentNullException("FileName cannot be nothing.")
        If String.IsNullOrEmpty(Delimiter) Then Throw New ArgumentNullException("Delimited cannot be nothing or an empty string.")
        Using tmpParser As New Microsoft.VisualBasic.FileIO.TextFieldParser(FilePath)
            ' TextFieldParser trims fields by default. Turning trimming off keeps leading and
            ' trailing spaces as part of each field.
            tmpParser.TrimWhiteSpace = False
            tmpParser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
            tmpParser.SetDelimiters(Delimiter)
            ' ReadFields skips blank lines and throws MalformedLineException on a line it cannot
            ' parse.
            Do While Not tmpParser.EndOfData
                CurrentLine = New List(Of String)
                CurrentFields = tmpParser.ReadFields
                For Each item As String In CurrentFields
                    CurrentLine.Add(item)
                Next

                FileContent.Add(CurrentLine)
            Loop

        End Using

        Return FileContent
    End Function
    ''' <summary>
    ''' Read a delimited file and returns a data table
    ''' </summary>
    ''' <param name="FilePath"></param>
    ''' <param name="FormatDefinition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReadDelimitedFile(FilePath As String, FormatDefinition As XmlDocument) As DataTable
        Dim Data As New DataTable(Path.GetFileNameWithoutExtension(FilePath))
        Dim col As DataColumn
        Dim i As Integer = 1
        Dim ColumnIndex As Integer = 0
        Dim Delimited As String
        Dim FileContent As List(Of List(Of String))
        Dim dtTempRow As DataRow
        Dim strDateFormat As String

        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentNullException("FileName cannot be nothing.")
        Dim FileBauilder As New FileBuilder(FilePath, FormatDefinition)

        'Validate the Format Defintion 
        FileBauilder.ValidateXmlFormatDefinition()


        ' The delimiter comes from the Delimiter attribute of the root FormatDefinition element
        ' rather than from any Column node.
        Delimited = FormatDefinition.SelectSingleNode("FormatDefinition").Attributes("Delimiter").Value

        For Each dtCol As XmlNode In FormatDefinition.SelectNodes("FormatDefinition/Content/Columns/Column")
            col = New DataColumn("Column" & i.ToString)
            If Not dtCol.Attributes("Name") Is Nothing Then
                col.ColumnName = dtCol.Attributes("Name").Value
            Else
                col.ColumnName = "Column" & i.ToString
            End If
            Select Case dtCol.Attributes("DataType").Value
                Case "String"
                    col.DataType = GetType(String)
                Case "Integer"
                    col.DataType = GetType(Integer)
                Case "Long"
                    col.DataType = GetType(Long)
                Case "Decimal"
                    col.DataType = GetType(Decimal)
                Case "Single"
                    col.DataType = GetType(Single)
                Case "Double"
                    col.DataType = GetType(Double)
                Case "DateTime"
                    col.DataType = GetType(DateTime)
            End Select

            Data.Columns.Add(col)
            i += 1
        Next dtCol

        ' This calls the string-delimiter overload, so an empty Delimiter attribute is rejected
        ' there.
        FileContent = ReadDelimitedFile(FilePath, Delimited)
        For Each FileContentRow As List(Of String) In FileContent
            ColumnIndex = 0
            dtTempRow = Data.NewRow
            For Each FileContentColumn As String In FileContentRow
                ' Fields are matched to columns by position. A row with more fields than columns
                ' throws on Columns.Item. A row with fewer fields leaves the remaining cells as
                ' DBNull.
                Select Case Data.Columns.Item(ColumnIndex).DataType.ToString
                    Case "System.String"
                        dtTempRow.Item(ColumnIndex) = FileContentColumn
                    Case "System.Int32"
                        dtTempRow.Item(ColumnIndex) = Convert.ToInt32(FileContentColumn)
                    Case "System.Int64"
                        dtTempRow.Item(ColumnIndex) = Convert.ToInt64(FileContentColumn)
                    Case "System.Decimal"
                        dtTempRow.Item(ColumnIndex) = Convert.ToDecimal(FileContentColumn)
                    Case "System.Single"
                        dtTempRow.Item(ColumnIndex) = Convert.ToSingle(FileContentColumn)
                    Case "System.Double"
                        dtTempRow.Item(ColumnIndex) = Convert.ToDouble(FileContentColumn)
                    Case "System.DateTime"
                        strDateFormat = FormatDefinition.SelectNodes("FormatDefinition/Content/Columns/Column").Item(ColumnIndex).Attributes("Format").Value
                        dtTempRow.Item(ColumnIndex) = DateTime.ParseExact(FileContentColumn, strDateFormat, My.Application.Culture)
                End Select
                ColumnIndex += 1
            Next

            Data.Rows.Add(dtTempRow)
        Next

        Return Data

    End Function
    ''' <summary>
    ''' Reads a fixed length file and returns a List(Of List(Of String)).
    ''' </summary>
    ''' <param name="FilePath">String value. Path of the File to be read minimum length is 1 for FilePath argument.</param>
    ''' <param name="FieldWidths">Integer array containing the fields widths.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReadFixedLengthFile(FilePath As String, FieldWidths As Integer()) As List(Of List(Of String))
        Dim FileContent As New List(Of List(Of String))
        Dim CurrentLine As List(Of String)
        Dim CurrentFields() As String

        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentNullException("FileName cannot be nothing.")
        If FieldWidths Is Nothing Then Throw New ArgumentNullException("FieldWidths cannot be nothing.")
        ' A null or empty width array is rejected before the file is opened.
        If FieldWidths.Length = 0 Then Throw New ArgumentNullException("ColumnLengths cannot be empty.")

        Using tmpParser As New Microsoft.VisualBasic.FileIO.TextFieldParser(FilePath)
            tmpParser.TrimWhiteSpace = False
            ' Each line is cut into consecutive fields of the given widths. For example, widths
            ' {3, 5} split "ABC12345" into "ABC" and "12345". A line that does not fit the widths
            ' makes ReadFields throw MalformedLineException.
            tmpParser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.FixedWidth
            tmpParser.FieldWidths = FieldWidths

            Do While Not tmpParser.EndOfData
                CurrentLine = New List(Of String)
                CurrentFields = tmpParser.ReadFields
                For Each item As String In CurrentFields
                    CurrentLine.Add(item)
                Next

                FileContent.Add(CurrentLine)
            Loop

        End Using

        Return FileContent
    End Function
    ''' <summary>
    ''' Reads a fixed length file and returns a datatable
    ''' </summary>
    ''' <param name="FilePath"></param>
    ''' <param name="FormatDefinition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReadFixedLengthFile(FilePath As String, FormatDefinition As XmlDocument) As DataTable
        Dim Data As New DataTable(Path.GetFileNameWithoutExtension(FilePath))
        Dim FileContent As List(Of List(Of String))
        Dim i As Integer
        Dim col As DataColumn
        Dim dtTempRow As DataRow
        Dim strDateFormat As String
        ' FieldWidths is sized from the number of Column nodes and filled from each node's Length
        ' attribute. It is then passed as the field widths.
        Dim FieldWidths(FormatDefinition.SelectNodes("FormatDefinition/Content/Columns/Column").Count - 1) As Integer

        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentNullException("FileName cannot be nothing.")

        Dim FileBauilder As New FileBuilder(FilePath, FormatDefinition)

        'Validate the Format Defintion 
        FileBauilder.ValidateXmlFormatDefinition()

        i = 0
        'Loop through columns to build the table 
        For Each dtCol As XmlNode In FormatDefinition.SelectNodes("FormatDefinition/Content/Columns/Column")
            col = New DataColumn("Column" & i.ToString)
            ' Every Column node must carry a numeric Length attribute, otherwise this line throws.
            FieldWidths(i) = Convert.ToInt32(dtCol.Attributes("Length").Value)
            If Not dtCol.Attributes("Name") Is Nothing Then
                col.ColumnName = dtCol.Attributes("Name").Value
            Else
                ' i is zero-based in this loop, so i + 1 keeps the default names as Column1,
                ' Column2 and so on, matching the other readers.
                col.ColumnName = "Column" & CStr(i + 1)
            End If
            Select Case dtCol.Attributes("DataType").Value
                Case "String"
                    col.DataType = GetType(String)
                Case "Integer"
                    col.DataType = GetType(Integer)
                Case "Long"
                    col.DataType = GetType(Long)
                Case "Decimal"
                    col.DataType = GetType(Decimal)
                Case "Single"
                    col.DataType = GetType(Single)
                Case "Double"
                    col.DataType = GetType(Double)
                Case "DateTime"
                    col.DataType = GetType(DateTime)
            End Select

            Data.Columns.Add(col)
            i += 1
        Next dtCol

        FileContent = ReadFixedLengthFile(FilePath, FieldWidths)
        For Each FileContentRow As List(Of String) In FileContent
            i = 0
            dtTempRow = Data.NewRow
            For Each FileContentColumn As String In FileContentRow
                ' Fields are matched to columns by position. A row with more fields than columns
                ' throws on Columns.Item. A row with fewer fields leaves the remaining cells as
                ' DBNull.
                Select Case Data.Columns.Item(i).DataType.ToString
                    Case "System.String"
                        dtTempRow.Item(i) = FileContentColumn
                    Case "System.Int32"
                        dtTempRow.Item(i) = Convert.ToInt32(FileContentColumn)
                    Case "System.Int64"
                        dtTempRow.Item(i) = Convert.ToInt64(FileContentColumn)
                    Case "System.Decimal"
                        dtTempRow.Item(i) = Convert.ToDecimal(FileContentColumn)
                    Case "System.Single"
                        dtTempRow.Item(i) = Convert.ToSingle(FileContentColumn)
                    Case "System.Double"
                        dtTempRow.Item(i) = Convert.ToDouble(FileContentColumn)
                    Case "System.DateTime"
                        strDateFormat = FormatDefinition.SelectNodes("FormatDefinition/Content/Columns/Column").Item(i).Attributes("Format").Value
                        dtTempRow.Item(i) = DateTime.ParseExact(FileContentColumn, strDateFormat, My.Application.Culture)
                End Select
                i += 1
            Next

            Data.Rows.Add(dtTempRow)
        Next
        Return Data
    End Function
    ''' <summary>
    ''' Reads binary data from a file
    ''' </summary>
    ''' <param name="FilePath">String value. Path of the File to be read minimum length is 1 for FilePath argument.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFileBytes(FilePath As String) As Byte()
        Dim ByteData() As Byte
        Dim FileStreamData As System.IO.FileStream
        Dim FileLength As Long

        ' A missing file throws before any stream is opened.
        If Not System.IO.File.Exists(FilePath) Then Throw New System.IO.FileNotFoundException()
        FileStreamData = New System.IO.FileStream(FilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        FileLength = FileStreamData.Length
        ' CInt throws OverflowException for a file longer than Integer.MaxValue bytes. An empty
        ' file gives ReDim ByteData(-1), which is a zero-length array.
        ReDim ByteData(CInt(FileLength) - 1)
        FileStreamData.Read(ByteData, 0, CInt(FileLength))
        FileStreamData.Close()
        Return ByteData
    End Function
    ''' <summary>
    ''' Appends one binary file onto the end of another binary file.
    ''' </summary>
    ''' <param name="PathOfFileToAppend">The full path of the fill to be appended to the destination file (including the file name) to be appended to the end of the destination file. Value cannot be Nothing or empty</param>
    ''' <param name="PathOfFileToBeAppendedTo">The full path of the fill to be appended to (including the file name) to be appended to the end of the destination file. Value cannot be Nothing or empty</param>
    ''' <remarks>If PathOfFileToAppend or PathOfFileToBeAppendedTo are empty, then an ArgumentNullException will be thrown.</remarks>
    Public Shared Sub AppendBinaryFile(PathOfFileToAppend As String, PathOfFileToBeAppendedTo As String)
        If String.IsNullOrEmpty(PathOfFileToAppend) Then
            Throw New ArgumentNullException("PathOfFileToAppend parameter cannot be null or empty.")
        End If

        If String.IsNullOrEmpty(PathOfFileToBeAppendedTo) Then
            Throw New ArgumentNullException("PathOfFileToBeAppendedTo parameter cannot be null or empty.")
        End If

        Dim bytFileToBeAppended As Byte()

        bytFileToBeAppended = My.Computer.FileSystem.ReadAllBytes(PathOfFileToAppend)
        ' Passing True appends. The destination is created if it does not exist, and the source is
        ' read into memory in full.
        My.Computer.FileSystem.WriteAllBytes(PathOfFileToBeAppendedTo, bytFileToBeAppended, True)
    End Sub
    ''' <summary>
    ''' Appends the contents of the all the Files specified in the List(Of String) FilePathsToAppend to the end of the file specified by the PathOfFileToBeAppendedTo parameter.
    ''' This overload will only append up to 1GB of data; files that do not fit within that limit are not appended. This was designed in an attempt
    ''' to process large files without intefering with other processes also using the same server.
    ''' </summary>
    ''' <param name="FilePathsToAppend">List(Of String) of all the paths to the binary files to be appended.</param>
    ''' <param name="PathOfFileToBeAppendedTo">String matching the path of the file to be appended to.</param>
    ''' <remarks>
    ''' If either parameter is empty or FilePathsToAppend is Nothing, then the least one item in the FilePathsToAppend collection is an empty string,
    ''' then an ArgumentNullException will be thrown.
    ''' </remarks>
    Public Shared Sub AppendBinaryFile(FilePathsToAppend As List(Of String), PathOfFileToBeAppendedTo As String)
        ' 1073741824 bytes is 1024 * 1024 * 1024, that is 1 GB. The paths deferred by the
        ' three-argument overload are discarded here.
        AppendBinaryFile(FilePathsToAppend, PathOfFileToBeAppendedTo, 1073741824)
    End Sub
    ''' <summary>
    ''' Appends the contents of the all the Files specified in the List(Of String) FilePathsToAppend to the end of the file specified by the PathOfFileToBeAppendedTo parameter.
    ''' This overload will only append up to MaxFileWriteSize bytes and returns the paths of the files that did not fit, so they can be appended by a further call. This was designed in an attempt
    ''' to process large files without intefering with other processes also using the same server.
    ''' </summary>
    ''' <param name="FilePathsToAppend">List(Of String) of all the paths to the binary files to be appended.</param>
    ''' <param name="PathOfFileToBeAppendedTo">String matching the path of the file to be appended to.</param>
    ''' <param name="MaxFileWriteSize">A long value specifying that maximum number of bytes to appended per iteration of the subroutine.</param>
    ''' <remarks>
    ''' If either parameter is empty or FilePathsToAppend is Nothing, then the least one item in the FilePathsToAppend collection is an empty string,
    ''' then an ArgumentNullException will be thrown.
    ''' </remarks>
    Public Shared Function AppendBinaryFile(FilePathsToAppend As List(Of String), PathOfFileToBeAppendedTo As String, MaxFileWriteSize As Long) As List(Of String)
        'If FilePathsToAppend Is nothing then throw an ArgumentNullException.
        If FilePathsToAppend Is Nothing Then
            Throw New ArgumentNullException("PathOfFilesToAppend parameter cannot be nothing.")
        End If

        'If FilePathsToAppend is empty then stop execution and exit function
        If FilePathsToAppend.Count = 0 Then Return New List(Of String)()

        'If any of the items in FilePathsToAppend is empty then throw an ArgumentNullException
        For Each strPathOfFileToAppend As String In FilePathsToAppend
            If String.IsNullOrEmpty(strPathOfFileToAppend) Then
                Throw New ArgumentNullException("None of the File Paths to be appended can be empty.")
            End If
        Next

        'If PathOfFileToBeAppendedTo Is empty then throw an ArgumentNullException
        If String.IsNullOrEmpty(PathOfFileToBeAppendedTo) Then
            Throw New ArgumentNullException("PathOfFileToBeAppendedTo parameter cannot be null or empty.")
        End If

        'Declare a list to contain the bytes to be written per iteration to the file.
        Dim AggregateBytes As New List(Of Byte())

        'Declare Byte Array and CurrentFileByteLength to store the length of the byte arrays returned from calling ReadAllBytes(path).
        Dim FileBytes As Byte()
        Dim CurrentFileByteLength As Long = 0

        'Declare a List(Of String) containing the paths of files still needing to be appended, returned to the caller.
        Dim NextPasseFilePaths As New List(Of String)
        'Declare object to write and append (if file exists) to the file specified in the PathOfFileToBeAppendedTo argument.
        Dim objOutputStream As New FileStream(PathOfFileToBeAppendedTo, FileMode.Append)
        Dim objBinaryWriter As New BinaryWriter(objOutputStream)

        Try
            'For each path specified in PathOfFileToBeAppended, read all bytes from the file specified at the path.
            'This data is then added to the List(Of Byte()) to be written.
            For Each FilePath As String In FilePathsToAppend
                ' Every source file is read fully into memory, including ones that end up
                ' deferred.
                FileBytes = My.Computer.FileSystem.ReadAllBytes(FilePath)

                'If no earlier file has been deferred and adding the length of the byte array to CurrentFileByteLength is still less than MaxFileWriteSize then add it.
                If NextPasseFilePaths.Count = 0 AndAlso CurrentFileByteLength + FileBytes.Length < MaxFileWriteSize Then
                    AggregateBytes.Add(FileBytes)
                    CurrentFileByteLength += FileBytes.Length
                Else
                    'If adding the length of the current byte array to the growing legnth will exceed MaxFileWriteSize
                    'then add the current file path to a new List(Of String) that is returned to the caller
                    'in order to append the remaining files to the output file.
                    NextPasseFilePaths.Add(FilePath)
                End If
            Next

            'Write the byte data pulled from the files specified in FilePathsToAppend to the end of the file specified in PathOfFileToBeAppendedTo.
            For Each ByteData As Byte() In AggregateBytes
                ' Writing starts only after every source has been read, so if any read throws,
                ' nothing is appended to the target.
                objBinaryWriter.Write(ByteData)
            Next
            Return NextPasseFilePaths
        Finally
            ' Closing the BinaryWriter also closes objOutputStream, so the target is released on
            ' both the normal and the exception path.
            objBinaryWriter.Close()
        End Try
    End Function
    ''' <summary>
    ''' Writes a value to a CSV File
    ''' </summary>
    ''' <param name="sw">StreamWriter Object targeting the CSV File</param>
    ''' <param name="Value">Value to be written to the CSV File</param>
    ''' <param name="IsRawText">Switch to indicate if CSV Raw Text to convert non-numeric values to text in Excel.</param>
    ''' <param name="Delimiter">Delimiter to be placed between values in a CSV File.</param>
    ''' <remarks></remarks>
    Public Shared Sub WriteCSVValue(sw As StreamWriter, Value As String, Optional IsRawText As Boolean = False, Optional Delimiter As String = ",")
        ' The leading "=" makes Excel read the quoted value as a formula that yields text, so
        ' values such as 00123 keep their leading zeros.
        If IsRawText Then sw.Write("=")
        sw.Write("""")
        If Not String.IsNullOrEmpty(Value) Then
            ' Embedded quotes are doubled as CSV requires. For example, He said "hi" is written as
            ' "He said ""hi""".
            sw.Write(Value.Replace("""", """"""))
        End If
        sw.Write("""")
        'Ensure that the Comma is no Empty to prevent bad runtime logic.
        If Not String.IsNullOrEmpty(Delimiter) Then sw.Write(Delimiter)
    End Sub
    ''' <summary>
    ''' Reads a CSV file into a collection of objects of type T.
    ''' </summary>
    ''' <typeparam name="T">Type of object to read each row of the CSV as.</typeparam>
    ''' <param name="s">Stream of the file to be read.</param>
    ''' <param name="SkipFirstRow">Boolean value indicating whether the first row of the CSV should be skipped.</param>
    ''' <param name="PropertyNames">Strings containing the names of properties to populate for objects in the collection of objects in the object of type T. These strings can be in any order, but the first listed will be associated with the first column of data, the second listed with the second column, etc.</param>
    ''' <returns>A collection of objects of type T populated with the data from the file at the provided path.</returns>
    ''' <remarks></remarks>
    Public Shared Function ReadListFromCSVFile(Of T)(s As Stream, SkipFirstRow As Boolean, ParamArray PropertyNames() As String) As List(Of T)
        'Declares needed variables
        Dim ReturnCollection As New List(Of T)
        Dim ObjectType As Type = GetType(T)
        Dim Properties As New List(Of System.Reflection.PropertyInfo)
        Dim RowIndex As Integer

        'Creates the PropertyInfo objects based on the names of Properties passed via the PropertyNames ParamArray.
        If PropertyNames IsNot Nothing Then
            For Each PropertyName As String In PropertyNames
                ' GetProperty returns Nothing for a name T does not have. That Nothing is still
                ' added so that later names stay aligned with their column positions.
                Dim PropInfo As System.Reflection.PropertyInfo = ObjectType.GetProperty(PropertyName, System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.GetProperty)
                Properties.Add(PropInfo)
            Next
        End If

        'Initializes the row index based on the SkipFirstRow parameter.
        If SkipFirstRow Then
            ' When the first row is skipped, RowIndex starts at 0, so the first row fails the
            ' RowIndex > 0 test and every later row passes. Starting at 1 keeps every row.
            RowIndex = 0
        Else
            RowIndex = 1
        End If

        ' Disposing the parser at the end of the Using block also closes the caller's stream s.
        ' Blank lines are skipped by ReadFields and produce no object.
        Using tmpParser As New Microsoft.VisualBasic.FileIO.TextFieldParser(s)
            tmpParser.TrimWhiteSpace = False
            tmpParser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
            ' Only commas are recognised as separators here.
            tmpParser.SetDelimiters(",")

            While Not tmpParser.EndOfData
                Dim CurrentLine() As String = tmpParser.ReadFields()
                'Checks to see if the current Row index is greater than 0. If it is, adds the entries in the CSV file to the ReturnCollection alos populating as many properties as possible do not
                'exceed the number of Properties in the object of type T.
                If RowIndex > 0 Then
                    ' Requires T to have a public parameterless constructor.
                    Dim CurrentObject As T = Activator.CreateInstance(Of T)()

                    ' Only as many columns as both the line and the name list provide are set.
                    ' Extra fields are ignored, and properties without a field keep their default
                    ' values.
                    For ColumnIndex As Integer = 0 To Math.Min(CurrentLine.Count, Properties.Count) - 1
                        Dim CurrentProp As System.Reflection.PropertyInfo = Properties.Item(ColumnIndex)

                        ' The raw field string is passed to SetValue with no conversion, so each
                        ' named property must accept a String.
                        If CurrentProp IsNot Nothing Then CurrentProp.SetValue(CurrentObject, CurrentLine(ColumnIndex), Nothing)
                    Next

                    'Add the CurrentObject to the ReturnCollection.
                    ReturnCollection.Add(CurrentObject)
                End If

                RowIndex += 1
            End While
        End Using

        'Return the ReturnCollection to the calling method.
        Return ReturnCollection
    End Function
    ''' <summary>
    ''' Reads a CSV file into a collection of objects of type T. The first row is implied to be a header row and is skipped.
    ''' </summary>
    ''' <typeparam name="T">Type of object to read each row of the CSV as.</typeparam>
    ''' <param name="s">Stream containing the file to be read. The first row is skipped.</param>
    ''' <param name="PropertyNames">Strings containing the names of properties to populate for objects in the collection of objects in the object of type T. These strings can be in any order, but the first listed will be associated with the first column of data, the second listed with the second column, etc.</param>
    ''' <returns>A collection of objects of type T populated with the data from the stream s.</returns>
    ''' <remarks></remarks>
    Public Shared Function ReadListFromCSVFile(Of T)(s As Stream, ParamArray PropertyNames() As String) As List(Of T)
        ' This overload always skips the first row as a header.
        Return ReadListFromCSVFile(Of T)(s, True, PropertyNames)
    End Function
    ''' <summary>
    ''' Creates an empty file in provided path and intializes the name of the file to a generic file name + ".txt" Extension
    ''' </summary>
    ''' <param name="FilePath">Path of the directory where the new file will be created</param>
    ''' <returns></returns>
    ''' <remarks>After calling this function it should be save to assume that there is more than 0 files in the specified directory.
    ''' Use the returned string as the file path for a file.</remarks>
    Public Shared Function GenerateRandomTextFile(FilePath As String) As String
        ' The prefix defaults to "TempFile_", so names take the form TempFile_10000.txt.
        Return GenerateRandomTextFile(FilePath, "TempFile_")
    End Function
    ''' <summary>
    ''' Creates an empty file in provided path and intializes the name of the file to the FileNamePrefix paramater + ".txt" Extension
    ''' </summary>
    ''' <param name="FilePath">Path of the directory where the new file will be created</param>
    ''' <returns></returns>
    ''' <remarks>After calling this function it should be save to assume that there is more than 0 files in the specified directory.
    ''' Use the returned string as the file path for a file.</remarks>
    Public Shared Function GenerateRandomTextFile(FilePath As String, FileNamePrefix As String) As String
        Dim intCount As Integer
        Dim strFilePath As String

        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentNullException("FilePath is an empty string.")
        If String.IsNullOrEmpty(FileNamePrefix) Then Throw New ArgumentNullException("FileNamePrefix is an empty string.")

        'Initializes starting file number and determines intital file name.
        intCount = 10000
        ' Numbering starts at 10000, so every generated name has at least five digits. For
        ' example, if TempFile_10000.txt exists, the loop moves on to TempFile_10001.txt.
        strFilePath = Path.Combine(FilePath, FileNamePrefix & intCount.ToString & ".txt")

        'Increments the file number until a newfile name is found. (4 digit random names do not seem to be working, so generic prefix is being appended).
        Do While System.IO.File.Exists(strFilePath)
            intCount += 1
            strFilePath = Path.Combine(FilePath, FileNamePrefix & intCount.ToString & ".txt")
        Loop

        'Creates the file and returns a string containing it's full path (including) file name.
        FileIO.FileSystem.WriteAllText(strFilePath, String.Empty, False, System.Text.Encoding.ASCII)

        Return strFilePath
    End Function
    ''' <summary>
    ''' Creates an empty file in provided path and intializes the name of the file to a generic file name + ".xml" Extension
    ''' </summary>
    ''' <param name="FilePath">Path of the directory where the new file will be created</param>
    ''' <returns></returns>
    ''' <remarks>After calling this function it should be save to assume that there is more than 0 files in the specified directory.
    ''' Use the returned string as the file path for a file.</remarks>
    Public Shared Function GenerateRandomXmlFile(FilePath As String) As String
        ' The prefix defaults to "TempFile_", so names take the form TempFile_10000.xml.
        Return GenerateRandomXmlFile(FilePath, "TempFile_")
    End Function
    ''' <summary>
    ''' Creates an empty file in provided path and intializes the name of the file to the FileNamePrefix paramater + ".xml" Extension
    ''' </summary>
    ''' <param name="FilePath">Path of the directory where the new file will be created</param>
    ''' <returns></returns>
    ''' <remarks>After calling this function it should be save to assume that there is more than 0 files in the specified directory.
    ''' Use the returned string as the file path for a file.</remarks>
    Public Shared Function GenerateRandomXmlFile(FilePath As String, FileNamePrefix As String) As String
        Dim intCount As Integer
        Dim strFilePath As String

        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentNullException("FilePath is an empty string.")
        If String.IsNullOrEmpty(FileNamePrefix) Then Throw New ArgumentNullException("FileNamePrefix is an empty string.")

        'Initializes starting file number and determines intital file name.
        intCount = 10000
        ' Numbering starts at 10000, so every generated name has at least five digits. For
        ' example, if TempFile_10000.xml exists, the loop moves on to TempFile_10001.xml.
        strFilePath = Path.Combine(FilePath, FileNamePrefix & intCount.ToString & ".xml")

        'Increments the file number until a newfile name is found. (4 digit random names do not seem to be working, so generic prefix is being appended).
        Do While System.IO.File.Exists(strFilePath)
            intCount += 1
            strFilePath = Path.Combine(FilePath, FileNamePrefix & intCount.ToString & ".xml")
        Loop

        'Creates the file and returns a string containing it's full path (including) file name.
        FileIO.FileSystem.WriteAllText(strFilePath, String.Empty, False, System.Text.Encoding.ASCII)

        Return strFilePath
    End Function
    ''' <summary>
    ''' Returns the path of a file with a randomly generated file name in a specified directory with a specified extension.
    ''' </summary>
    ''' <param name="TargetDirectory">The file path of the directory that the file should be written to.</param>
    ''' <param name="FileExtension">The file extension of the file to be written.</param>
    ''' <returns>A string containing the file path of the file.</returns>
    ''' <remarks>It is important to note that this function does not actually do anything with files, it solely generates a file path for a randomly generated file name.</remarks>
    Public Shared Function GenerateRandomFileName(TargetDirectory As String, FileExtension As String) As String
        Dim NewFileGUID As System.Guid
        Dim FilePath As String

        If String.IsNullOrEmpty(TargetDirectory) Then Throw New ArgumentNullException("FilePath is an empty string.")
        If String.IsNullOrEmpty(FileExtension) Then Throw New ArgumentNullException("FileExtension is an empty string.")


        NewFileGUID = System.Guid.NewGuid()
        ' Removing the hyphens leaves the GUID as 32 hex digits. FileExtension is appended as
        ' given, so it must include its own dot, for example ".csv".
        FilePath = Path.Combine(TargetDirectory, NewFileGUID.ToString.Replace("-", "") & FileExtension)

        Return FilePath
    End Function
    ''' <summary>
    ''' Returns the path of a file with a randomly generated file name, with the provided prefix in a specified directory with a specified extension.
    ''' </summary>
    ''' <param name="TargetDirectory">The file path of the directory that the file should be written to.</param>
    ''' <param name="FileNamePrefix">The prefix to be added to the front of the randomly generated file portion of the file name before the file extension.</param>
    ''' <param name="FileExtension">The file extension of the file to be written.</param>
    ''' <returns>A string containing the file path of the file.</returns>
    ''' <remarks>It is important to note that this function does not actually do anything with files, it solely generates a file path for a randomly generated file name.</remarks>
    Public Shared Function GenerateRandomFileName(TargetDirectory As String, FileNamePrefix As String, FileExtension As String) As String
        Dim FilePath As String
        Dim NewFileGUID As Guid

        If String.IsNullOrEmpty(TargetDirectory) Then Throw New ArgumentNullException("FilePath is an empty string.")
        If String.IsNullOrEmpty(FileNamePrefix) Then Throw New ArgumentNullException("FileNamePrefix is an empty string.")
        If String.IsNullOrEmpty(FileExtension) Then Throw New ArgumentNullException("FileNamePrefix is an empty string.")

        NewFileGUID = Guid.NewGuid
        ' The prefix comes before the 32 hex digits of the GUID. FileExtension is appended as
        ' given, so it must include its own dot.
        FilePath = Path.Combine(TargetDirectory, FileNamePrefix & NewFileGUID.ToString.Replace("-", "") & FileExtension)
        Return FilePath
    End Function

End Class
