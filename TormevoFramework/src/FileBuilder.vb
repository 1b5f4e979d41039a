' Builds a text file in memory from typed values, one row at a time, following an XML format
' definition that lists the columns for each kind of row (header, three levels of section header
' and footer, content and footer). The constructors store the definition and validate it at once,
' reading the optional delimiter and checking the document against a fixed-length or a delimited
' schema from the assembly's embedded resources. A caller picks a row kind with SetRowType, then
' calls the Append overload that matches each column's DataType, in column order. Each Append
' checks the column's limits, formats and pads the value, adds it to a shared buffer and moves a
' column cursor that wraps to a new line after the row's last column. Save writes the buffer as
' ASCII and refuses while a row is only partly filled.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema

Public Class FileBuilder
    Public Const c_XmlNameSpace As String = "http://www.Tormevo.com/FileBuilderFormatDefinition"
    ''' <summary>
    ''' Stays empty when the single-argument constructor is used, and then the parameterless Save
    ''' throws, so only Save(FilePath) can write the file.
    ''' </summary>
    Private m_FilePath As String = String.Empty
    ''' <summary>
    ''' Zero-based index into the current row type's column list. It returns to 0 after the last
    ''' column of a row, so a nonzero value means a row is partly written, which is what both Save
    ''' overloads check.
    ''' </summary>
    Private m_CurrentColumnNumber As Integer
    ''' <summary>
    ''' Holds the whole file text. Nothing here clears it, so a second Save writes the earlier text
    ''' again together with anything appended since.
    ''' </summary>
    Private m_Content As New StringBuilder
    ''' <summary>
    ''' An empty string means fixed-length output. Otherwise it is the definition's Delimiter
    ''' attribute, placed between columns but never after a row's last column.
    ''' </summary>
    Private m_Delimiter As String = ""
    ''' <summary>
    ''' Chooses which column list GetColumns returns. Validation resets it to Content, so every
    ''' instance starts on content rows.
    ''' </summary>
    Private m_RowType As RowTypes = RowTypes.Content
    Private m_Format As XmlDocument

    ''' <summary>
    ''' Validation runs inside the constructor, so an invalid definition makes construction fail
    ''' rather than the first Append.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, ByVal Format As XmlDocument)
        m_FilePath = FilePath
        m_Format = Format
        ValidateXmlFormatDefinition()
    End Sub

    ''' <summary>
    ''' Without a path, the file must be written with Save(FilePath).
    ''' </summary>
    Public Sub New(ByVal Format As XmlDocument)
        m_Format = Format
        ValidateXmlFormatDefinition()
    End Sub

    ''' <summary>
    ''' Called again on every Append, so the column list always follows the current row type.
    ''' SelectNodes gives an empty list when the definition has no section for that row type, and
    ''' indexing an empty XmlNodeList returns Nothing, so the Append that follows fails with a null
    ''' reference.
    ''' </summary>
    Private Function GetColumns() As XmlNodeList
        Select Case m_RowType
            Case RowTypes.Header
                Return m_Format.SelectNodes("FormatDefinition/Header/Columns/Column")
            Case RowTypes.SectionHeader1
                Return m_Format.SelectNodes("FormatDefinition/SectionHeader1/Columns/Column")
            Case RowTypes.SectionHeader2
                Return m_Format.SelectNodes("FormatDefinition/SectionHeader2/Columns/Column")
            Case RowTypes.SectionHeader3
                Return m_Format.SelectNodes("FormatDefinition/SectionHeader3/Columns/Column")
            Case RowTypes.Content
                Return m_Format.SelectNodes("FormatDefinition/Content/Columns/Column")
            Case RowTypes.SectionFooter1
                Return m_Format.SelectNodes("FormatDefinition/SectionFooter1/Columns/Column")
            Case RowTypes.SectionFooter2
                Return m_Format.SelectNodes("FormatDefinition/SectionFooter2/Columns/Column")
            Case RowTypes.SectionFooter3
                Return m_Format.SelectNodes("FormatDefinition/SectionFooter3/Columns/Column")
            Case RowTypes.Footer
                Return m_Format.SelectNodes("FormatDefinition/Footer/Columns/Column")
            ' Reached only for RowTypes values that have no section mapped above.
            Case Else
                Throw New ArgumentException("RowType is not defined.")
        End Select
    End Function

    ''' <summary>
    ''' Writes to the constructor's path and overwrites any existing file, because the append
    ''' argument is False. It returns False without touching the disk when nothing has been
    ''' appended, and True after writing.
    ''' </summary>
    Public Function Save() As Boolean
        If String.IsNullOrEmpty(m_FilePath) Then
            Throw New ArgumentException("No file name was provided.", "Value")
        End If

        If m_Content.Length = 0 Then
            Return False
        Else
            ' A nonzero cursor means the last row is missing columns and has no line ending yet,
            ' so writing now would produce a truncated row.
            If Not m_CurrentColumnNumber = 0 Then
                Throw New Framework.Exceptions.FileBuilderFileNotCompleteException
            End If

            ' The ASCII encoding turns any character outside 7-bit ASCII into a question mark in
            ' the file.
            My.Computer.FileSystem.WriteAllText(m_FilePath, m_Content.ToString, False, System.Text.Encoding.ASCII)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Uses the given path for this write only. The stored m_FilePath stays as it was.
    ''' </summary>
    Public Function Save(ByVal FilePath As String) As Boolean
        If String.IsNullOrEmpty(FilePath) Then
            Throw New ArgumentException("File Path must be provided.", "FilePath")
        End If

        If m_Content.Length = 0 Then
            Return False
        Else
            If Not m_CurrentColumnNumber = 0 Then
                Throw New Framework.Exceptions.FileBuilderFileNotCompleteException
            End If

            My.Computer.FileSystem.WriteAllText(FilePath, m_Content.ToString, False, System.Text.Encoding.ASCII)
            Return True
        End If
    End Function

    ''' <summary>
    ''' The current column must have DataType "String". Length, when present, is a maximum, and
    ''' shorter values are filled out to it by the padding step.
    ''' </summary>
    Public Sub Append(ByVal Value As String)
        If Value Is Nothing Then
            Throw New ArgumentException("A value of 'Nothing' cannot be provided for the 'Value' parameter.", "Value")
        End If

        Dim aColumns As XmlNodeList = GetColumns()
        ' Picks the definition for the column the cursor points at. The value must match that
        ' column's type, so callers have to append in the definition's column order.
        Dim aColumn As XmlNode = aColumns(m_CurrentColumnNumber)
        Dim aStringValue As String = Value.ToString()

        If aColumn.Attributes("DataType").Value <> "String" Then
            Throw New ArgumentException("Column #" & m_CurrentColumnNumber.ToString & " is defined as type " & aColumn.Attributes("DataType").Value & ".")
        End If

        ' Example: with Length 5, PadType Left and PadString "0", the value "42" passes this check
        ' and becomes "00042" below, while "123456" throws.
        If aColumn.Attributes("Length") IsNot Nothing Then
            If aStringValue.Length > Convert.ToInt32(aColumn.Attributes("Length").Value) Then
                Throw New ArgumentException("Expected length of next value is " & Convert.ToInt32(aColumn.Attributes("Length").Value) & ", actual length is " & Value.Length)
            End If
        End If

        If aColumn.Attributes("PadType") IsNot Nothing Then
            Select Case aColumn.Attributes("PadType").Value
                Case "Right"
                    ' Only the first character of PadString is used. Padding needs the Length
                    ' attribute as well, and validation enforces that for content columns.
                    aStringValue = aStringValue.PadRight(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
                Case "Left"
                    aStringValue = aStringValue.PadLeft(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
            End Select
        End If
        ' Example with three columns and delimiter ",": appending "a", "b" and "c" gives "a,b,c"
        ' followed by a carriage return and line feed. After the third call the cursor becomes 3,
        ' which is past index 2, so it resets to 0.
        m_Content.Append(aStringValue)
        m_CurrentColumnNumber += 1
        If m_CurrentColumnNumber > aColumns.Count - 1 Then
            m_Content.Append(vbNewLine)
            m_CurrentColumnNumber = 0
        Else
            ' Fixed-length rows get nothing between columns, because their widths come from
            ' padding alone.
            If Not m_Delimiter = "" Then
                m_Content.Append(m_Delimiter)
            End If
        End If
    End Sub

    ''' <summary>
    ''' MaxNumber and MinNumber are inclusive limits. The Length check counts the text form
    ''' including any minus sign, so -42 needs a Length of at least 3.
    ''' </summary>
    Public Sub Append(ByVal Value As Integer)
        Dim aStringValue As String = Value.ToString()
        Dim aColumns As XmlNodeList = GetColumns()
        Dim aColumn As XmlNode = aColumns(m_CurrentColumnNumber)

        If aColumn.Attributes("DataType").Value <> "Integer" Then
            Throw New ArgumentException("Column #" & m_CurrentColumnNumber.ToString & " is defined as type " & aColumn.Attributes("DataType").Value & ".")
        End If

        If aColumn.Attributes("MaxNumber") IsNot Nothing Then
            If Value > Convert.ToInt32(aColumn.Attributes("MaxNumber").Value) Then
                Throw New ArgumentException("Integer value is too large. Maximum value is " & aColumn.Attributes("MaxNumber").Value & ", actual value is " & Value.ToString)
            End If
        End If

        If aColumn.Attributes("MinNumber") IsNot Nothing Then
            If Value < Convert.ToInt32(aColumn.Attributes("MinNumber").Value) Then
                Throw New ArgumentException("Integer value is too small. Minimum value is " & aColumn.Attributes("MinNumber").Value & ", actual value is " & Value.ToString)
            End If
        End If

        If aColumn.Attributes("Length") IsNot Nothing Then
            If aStringValue.Length > Convert.ToInt32(aColumn.Attributes("Length").Value) Then
                Throw New ArgumentException("Expected length of next value is " & Convert.ToInt32(aColumn.Attributes("Length").Value) & ", actual length is " & aStringValue.Length)
            End If
        End If

        If aColumn.Attributes("PadType") IsNot Nothing Then
            Select Case aColumn.Attributes("PadType").Value
                Case "Right"
                    aStringValue = aStringValue.PadRight(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
                Case "Left"
                    aStringValue = aStringValue.PadLeft(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
            End Select
        End If
        m_Content.Append(aStringValue)
        m_CurrentColumnNumber += 1
        If m_CurrentColumnNumber > aColumns.Count - 1 Then
            m_Content.Append(vbNewLine)
            m_CurrentColumnNumber = 0
        Else
            If Not m_Delimiter = "" Then
                m_Content.Append(m_Delimiter)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same steps as the Integer overload, but the limits are parsed as 64-bit values. Length is
    ''' still read as a 32-bit number.
    ''' </summary>
    Public Sub Append(ByVal Value As Long)
        Dim aStringValue As String = Value.ToString()
        Dim aColumns As XmlNodeList = GetColumns()
        Dim aColumn As XmlNode = aColumns(m_CurrentColumnNumber)

        If aColumn.Attributes("DataType").Value <> "Long" Then
            Throw New ArgumentException("Column #" & m_CurrentColumnNumber.ToString & " is defined as type " & aColumn.Attributes("DataType").Value & ".")
        End If

        If aColumn.Attributes("MaxNumber") IsNot Nothing Then
            If Value > Convert.ToInt64(aColumn.Attributes("MaxNumber").Value) Then
                Throw New ArgumentException("Long value is too large. Maximum value is " & aColumn.Attributes("MaxNumber").Value & ", actual value is " & Value.ToString)
            End If
        End If

        If aColumn.Attributes("MinNumber") IsNot Nothing Then
            If Value < Convert.ToInt64(aColumn.Attributes("MinNumber").Value) Then
                Throw New ArgumentException("Long value is too small. Minimum value is " & aColumn.Attributes("MinNumber").Value & ", actual value is " & Value.ToString)
            End If
        End If

        If aColumn.Attributes("Length") IsNot Nothing Then
            If aStringValue.Length > Convert.ToInt32(aColumn.Attributes("Length").Value) Then
                Throw New ArgumentException("Expected length of next value is " & Convert.ToInt32(aColumn.Attributes("Length").Value) & ", actual length is " & aStringValue.Length)
            End If
        End If

        If aColumn.Attributes("PadType") IsNot Nothing Then
            Select Case aColumn.Attributes("PadType").Value
                Case "Right"
                    aStringValue = aStringValue.PadRight(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
                Case "Left"
                    aStringValue = aStringValue.PadLeft(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
            End Select
        End If
        m_Content.Append(aStringValue)
        m_CurrentColumnNumber += 1
        If m_CurrentColumnNumber > aColumns.Count - 1 Then
            m_Content.Append(vbNewLine)
            m_CurrentColumnNumber = 0
        Else
            If Not m_Delimiter = "" Then
                m_Content.Append(m_Delimiter)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rounds the value to SignificantDigits decimal places, which is 0 when the attribute is
    ''' absent, so the value then becomes a whole number. The range checks run on the unrounded
    ''' value, so a value just above MaxNumber is rejected even if rounding would bring it within
    ''' range.
    ''' </summary>
    Public Sub Append(ByVal Value As Decimal)
        Dim aDecimalPlaces As Integer
        Dim aDecimalValue As Decimal = Value
        Dim aStringValue As String = ""
        Dim aColumns As XmlNodeList = GetColumns()
        Dim aColumn As XmlNode = aColumns(m_CurrentColumnNumber)

        ' Read before the type check, so a column of another type with an unparsable
        ' SignificantDigits fails here with a format error rather than the type message.
        If Not aColumn.Attributes("SignificantDigits") Is Nothing Then aDecimalPlaces = Convert.ToInt32(aColumn.Attributes("SignificantDigits").Value)

        If aColumn.Attributes("DataType").Value <> "Decimal" Then
            Throw New ArgumentException("Column #" & m_CurrentColumnNumber.ToString & " is defined as type " & aColumn.Attributes("DataType").Value & ".")
        End If

        If aColumn.Attributes("MaxNumber") IsNot Nothing Then
            If Value > Convert.ToDecimal(aColumn.Attributes("MaxNumber").Value) Then
                Throw New ArgumentException("Decimal value is too large. Maximum value is " & aColumn.Attributes("MaxNumber").Value & ", actual value is " & Value.ToString)
            End If
        End If

        If aColumn.Attributes("MinNumber") IsNot Nothing Then
            If Value < Convert.ToDecimal(aColumn.Attributes("MinNumber").Value) Then
                Throw New ArgumentException("Decimal value is too small. Minimum value is " & aColumn.Attributes("MinNumber").Value & ", actual value is " & Value.ToString)
            End If
        End If

        ' Scale, round, unscale. Example with SignificantDigits 2: 12.346 becomes 1234.6,
        ' Math.Round makes that 1235, dividing gives 12.35, and the F2 format produces "12.35".
        ' Math.Round sends exact halves to the even neighbour.
        aDecimalValue = CDec(aDecimalValue * CDbl(10) ^ aDecimalPlaces)
        aDecimalValue = Math.Round(aDecimalValue)
        aDecimalValue = CDec(aDecimalValue / (CDbl(10) ^ aDecimalPlaces))
        aStringValue = aDecimalValue.ToString("F" & aDecimalPlaces)

        ' The comparison ignores case. Any value other than "false" keeps the decimal point.
        If aColumn.Attributes("IncludeDecimal") IsNot Nothing Then
            If aColumn.Attributes("IncludeDecimal").Value.ToLower = "false" Then
                ' Gives an implied decimal: "12.35" is written as "1235", and the reader must know
                ' the column's SignificantDigits to restore it.
                aStringValue = aStringValue.Replace(".", "")
            End If
        End If

        ' Checked after the point is removed, so Length counts digits and sign only. For example,
        ' "1235" fits a Length of 4.
        If aColumn.Attributes("Length") IsNot Nothing Then
            If aStringValue.Length > Convert.ToInt32(aColumn.Attributes("Length").Value) Then
                Throw New ArgumentException("Expected length of next value is " & Convert.ToInt32(aColumn.Attributes("Length").Value) & ", actual length is " & aStringValue.Length)
            End If
        End If
        If aColumn.Attributes("PadType") IsNot Nothing Then
            Select Case aColumn.Attributes("PadType").Value
                Case "Right"
                    aStringValue = aStringValue.PadRight(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
                Case "Left"
                    aStringValue = aStringValue.PadLeft(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
            End Select
        End If
        m_Content.Append(aStringValue)
        m_CurrentColumnNumber += 1
        If m_CurrentColumnNumber > aColumns.Count - 1 Then
            m_Content.Append(vbNewLine)
            m_CurrentColumnNumber = 0
        Else
            If Not m_Delimiter = "" Then
                m_Content.Append(m_Delimiter)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rounding and formatting as the Decimal overload, carried out in single precision. The
    ''' result is converted back to Single after each step.
    ''' </summary>
    Public Sub Append(ByVal Value As Single)
        Dim aDecimalPlaces As Integer
        Dim aDecimalValue As Single = Value
        Dim aStringValue As String = ""
        Dim aColumns As XmlNodeList = GetColumns()
        Dim aColumn As XmlNode = aColumns(m_CurrentColumnNumber)

        If Not aColumn.Attributes("SignificantDigits") Is Nothing Then aDecimalPlaces = Convert.ToInt32(aColumn.Attributes("SignificantDigits").Value)

        If aColumn.Attributes("DataType").Value <> "Single" Then
            Throw New ArgumentException("Column #" & m_CurrentColumnNumber.ToString & " is defined as type " & aColumn.Attributes("DataType").Value & ".")
        End If

        If aColumn.Attributes("MaxNumber") IsNot Nothing Then
            If Value > Convert.ToSingle(aColumn.Attributes("MaxNumber").Value) Then
                Throw New ArgumentException("Single value is too large. Maximum value is " & aColumn.Attributes("MaxNumber").Value & ", actual value is " & Value.ToString)
            End If
        End If

        If aColumn.Attributes("MinNumber") IsNot Nothing Then
            If Value < Convert.ToSingle(aColumn.Attributes("MinNumber").Value) Then
                Throw New ArgumentException("Single value is too small. Minimum value is " & aColumn.Attributes("MinNumber").Value & ", actual value is " & Value.ToString)
            End If
        End If

        ' The scaled product is computed as a Double and narrowed to Single, so large
        ' SignificantDigits values can lose digits before rounding.
        aDecimalValue = CSng(aDecimalValue * CDbl(10) ^ aDecimalPlaces)
        aDecimalValue = CSng(Math.Round(aDecimalValue))
        aDecimalValue = CSng(aDecimalValue / (CDbl(10) ^ aDecimalPlaces))
        aStringValue = aDecimalValue.ToString("F" & aDecimalPlaces)

        If aColumn.Attributes("IncludeDecimal") IsNot Nothing Then
            If aColumn.Attributes("IncludeDecimal").Value.ToLower = "false" Then
                aStringValue = aStringValue.Replace(".", "")
            End If
        End If

        If aColumn.Attributes("Length") IsNot Nothing Then
            If aStringValue.Length > Convert.ToInt32(aColumn.Attributes("Length").Value) Then
                Throw New ArgumentException("Expected length of next value is " & Convert.ToInt32(aColumn.Attributes("Length").Value) & ", actual length is " & aStringValue.Length)
            End If
        End If

        If aColumn.Attributes("PadType") IsNot Nothing Then
            Select Case aColumn.Attributes("PadType").Value
                Case "Right"
                    aStringValue = aStringValue.PadRight(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
                Case "Left"
                    aStringValue = aStringValue.PadLeft(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
            End Select
        End If
        m_Content.Append(aStringValue)
        m_CurrentColumnNumber += 1
        If m_CurrentColumnNumber > aColumns.Count - 1 Then
            m_Content.Append(vbNewLine)
            m_CurrentColumnNumber = 0
        Else
            If Not m_Delimiter = "" Then
                m_Content.Append(m_Delimiter)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the Decimal overload, done entirely in Double arithmetic.
    ''' </summary>
    Public Sub Append(ByVal Value As Double)
        Dim aDecimalPlaces As Integer
        Dim aColumns As XmlNodeList = GetColumns()
        Dim aDecimalValue As Double = Value
        Dim aStringValue As String = ""
        Dim aColumn As XmlNode = aColumns(m_CurrentColumnNumber)

        If Not aColumn.Attributes("SignificantDigits") Is Nothing Then aDecimalPlaces = Convert.ToInt32(aColumn.Attributes("SignificantDigits").Value)

        If aColumn.Attributes("DataType").Value <> "Double" Then
            Throw New ArgumentException("Column #" & m_CurrentColumnNumber.ToString & " is defined as type " & aColumn.Attributes("DataType").Value & ".")
        End If

        If aColumn.Attributes("MaxNumber") IsNot Nothing Then
            If Value > Convert.ToDouble(aColumn.Attributes("MaxNumber").Value) Then
                Throw New ArgumentException("Double value is too large. Maximum value is " & aColumn.Attributes("MaxNumber").Value & ", actual value is " & Value.ToString)
            End If
        End If

        If aColumn.Attributes("MinNumber") IsNot Nothing Then
            If Value < Convert.ToDouble(aColumn.Attributes("MinNumber").Value) Then
                Throw New ArgumentException("Double value is too small. Minimum value is " & aColumn.Attributes("MinNumber").Value & ", actual value is " & Value.ToString)
            End If
        End If

        ' Example with SignificantDigits 1: 3.26 becomes 32.6, rounds to 33, then 3.3, formatted
        ' "3.3". With IncludeDecimal set to false it is written as "33".
        aDecimalValue = Value * CDbl(10) ^ aDecimalPlaces
        aDecimalValue = Math.Round(aDecimalValue)
        aDecimalValue = aDecimalValue / (CDbl(10) ^ aDecimalPlaces)
        aStringValue = aDecimalValue.ToString("F" & aDecimalPlaces)

        If aColumn.Attributes("IncludeDecimal") IsNot Nothing Then
            If aColumn.Attributes("IncludeDecimal").Value.ToLower = "false" Then
                aStringValue = aStringValue.Replace(".", "")
            End If
        End If

        If aColumn.Attributes("Length") IsNot Nothing Then
            If aStringValue.Length > Convert.ToInt32(aColumn.Attributes("Length").Value) Then
                Throw New ArgumentException("Expected length of next value is " & Convert.ToInt32(aColumn.Attributes("Length").Value) & ", actual length is " & aStringValue.Length)
            End If
        End If

        If aColumn.Attributes("PadType") IsNot Nothing Then
            Select Case aColumn.Attributes("PadType").Value
                Case "Right"
                    aStringValue = aStringValue.PadRight(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
                Case "Left"
                    aStringValue = aStringValue.PadLeft(Convert.ToInt32(aColumn.Attributes("Length").Value), aColumn.Attributes("PadString").Value(0))
            End Select
        End If
        m_Content.Append(aStringValue)
        m_CurrentColumnNumber += 1
        If m_CurrentColumnNumber > aColumns.Count - 1 Then
            m_Content.Append(vbNewLine)
            m_CurrentColumnNumber = 0
        Else
            If Not m_Delimiter = "" Then
                m_Content.Append(m_Delimiter)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Has no Length check and no padding, so the column's width comes only from its Format string.
    ''' MaxDateTime and MinDateTime are inclusive and are parsed with Convert.ToDateTime.
    ''' </summary>
    Public Sub Append(ByVal Value As DateTime)
        Dim aStringValue As String
        Dim aColumns As XmlNodeList = GetColumns()
        Dim aColumn As XmlNode = aColumns(m_CurrentColumnNumber)

        If aColumn.Attributes("DataType").Value <> "DateTime" Then
            Throw New ArgumentException("Column #" & m_CurrentColumnNumber.ToString & " is defined as type " & aColumn.Attributes("DataType").Value & ".")
        End If

        If aColumn.Attributes("MaxDateTime") IsNot Nothing Then
            If Value > Convert.ToDateTime(aColumn.Attributes("MaxDateTime").Value) Then
                Throw New ArgumentException("Date value is too large. Maximum value is " & aColumn.Attributes("MaxDateTime").Value & ", actual value is " & Value.ToString)
            End If
        End If

        If aColumn.Attributes("MinDateTime") IsNot Nothing Then
            If Value < Convert.ToDateTime(aColumn.Attributes("MinDateTime").Value) Then
                Throw New ArgumentException("Date value is too small. Minimum value is " & aColumn.Attributes("MinDateTime").Value & ", actual value is " & Value.ToString)
            End If
        End If

        ' The Format attribute is read without a presence check, so a DateTime column without
        ' Format fails here with a null reference.
        aStringValue = Value.ToString(aColumn.Attributes("Format").Value)

        m_Content.Append(aStringValue)
        m_CurrentColumnNumber += 1
        If m_CurrentColumnNumber > aColumns.Count - 1 Then
            m_Content.Append(vbNewLine)
            m_CurrentColumnNumber = 0
        Else
            If Not m_Delimiter = "" Then
                m_Content.Append(m_Delimiter)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The cursor is not reset, so a change in the middle of a row makes the next Append use the
    ''' same column index in the new row type's list. Callers normally switch only after a row has
    ''' been completed.
    ''' </summary>
    Public Sub SetRowType(ByVal RowType As RowTypes)
        m_RowType = RowType
    End Sub

    ''' <summary>
    ''' Public and also called by both constructors. Each call reads the delimiter again and resets
    ''' the row type to Content, so calling it mid-build changes which columns the next Append uses.
    ''' </summary>
    Public Sub ValidateXmlFormatDefinition()
        Dim aAssembly As System.Reflection.Assembly = Me.GetType().Assembly
        Dim aXsdResourceStream As Stream
        Dim aXsdResourceStreamReader As StreamReader = Nothing

        If m_Format Is Nothing Then
            Throw New ArgumentNullException("Format must be defined.")
        End If

        Try

            ' The root element must be named FormatDefinition. If it is not, the lookup returns
            ' Nothing and the attribute access throws before any schema check runs.
            Dim aFormatDefinitionNode As XmlNode = m_Format.SelectSingleNode("FormatDefinition")
            If Not aFormatDefinitionNode.Attributes("Delimiter") Is Nothing Then
                m_Delimiter = aFormatDefinitionNode.Attributes("Delimiter").Value
            End If
            ' The delimiter decides which embedded schema applies. A Delimiter attribute whose
            ' value is empty counts as fixed-length.
            If m_Delimiter = "" Then
                aXsdResourceStream = aAssembly.GetManifestResourceStream("FileBuilderFormatDefinition_FixedLength.xsd")
            Else
                aXsdResourceStream = aAssembly.GetManifestResourceStream("FileBuilderFormatDefinition_Delimited.xsd")
            End If
            ' The reader is used only for its BaseStream. It is created so the Finally block can
            ' dispose it, which also closes the resource stream.
            aXsdResourceStreamReader = New StreamReader(aXsdResourceStream)
            Xml.Validate(m_Format, aXsdResourceStreamReader.BaseStream)

            ' Forces Content so the loop below checks content columns. Other row types get only
            ' the schema check, not these attribute rules.
            m_RowType = RowTypes.Content
            For Each n As XmlNode In GetColumns()
                ' In fixed-length files every column without a Format attribute needs a Length,
                ' because padding to that width is what lines the columns up.
                If m_Delimiter = "" Then
                    If n.Attributes("Format") Is Nothing Then
                        If n.Attributes("Length") Is Nothing Then
                            Throw New FormatException("The Length attribute must be present when the PadType attribute is present.")
                        End If
                    End If
                End If
                ' Length, PadType and PadString come as a set: all or none. Combined with the rule
                ' above, every fixed-length content column without a Format attribute must carry
                ' all three. For example, Length="5" alone throws here.
                If (n.Attributes("Length") IsNot Nothing) _
                    Or (n.Attributes("PadType") IsNot Nothing) _
                    Or (n.Attributes("PadString") IsNot Nothing) Then
                    If (n.Attributes("Length") Is Nothing) _
                        Or (n.Attributes("PadType") Is Nothing) _
                        Or (n.Attributes("PadString") Is Nothing) Then
                        Throw New FormatException("If Length, PadType, or PadString attributes are applied to a formatted column, all three must be applied.")
                    End If
                End If
            Next

        Finally
            ' Runs whether validation passes or throws, so the schema stream is released either
            ' way.
            If aXsdResourceStreamReader IsNot Nothing Then
                aXsdResourceStreamReader.Dispose()
            End If
        End Try

    End Sub

End Class
