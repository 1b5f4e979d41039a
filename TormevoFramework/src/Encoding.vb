Imports System.Text
Imports System.IO

Public NotInheritable Class Encoding


#Region " Public Enumerations "

    Enum EncodingType
        [Default] = 0
        ASCII = 1
        UTF7 = 2
        UTF8 = 3
        Unicode = 4
    End Enum

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

#End Region

#Region " Public Shared Methods "

#Region " Encode and Decode "

    Public Shared Function GetBytes(ByVal Input As String) As Byte()

        'Check Arguments
        If Input Is Nothing Then Throw New ArgumentNullException("Input", "Input cannot be Nothing.")

        'Call other method using the default type.
        Return GetBytes(Input, EncodingType.Default)

    End Function

    Public Shared Function GetBytes(ByVal Input As String, ByVal TargetEncoding As EncodingType) As Byte()

        'Chek Arguments
        If Input Is Nothing Then Throw New ArgumentNullException("Input", "Input cannot be Nothing.")

        'Call GetEncoding with the selection and encode the data
        Return GetEncoding(TargetEncoding).GetBytes(Input)

    End Function

    Public Shared Function GetString(ByVal Input As Byte()) As String

        'Check Arguments
        If Input Is Nothing Then Throw New ArgumentNullException("Input", "Input cannot be Nothing.")

        'Call other method
        Return GetString(Input, EncodingType.Default)

    End Function

    Public Shared Function GetString(ByVal Input As Byte(), ByVal TargetEncoding As EncodingType) As String

        'Check Arguments
        If Input Is Nothing Then Throw New ArgumentNullException("Input", "Input cannot be Nothing.")

        'Decode and return data using the selected type
        Return GetEncoding(TargetEncoding).GetString(Input)

    End Function

    Public Shared Function GetString(ByVal Input As Stream) As String

        'Check Arguments
        If Input Is Nothing Then Throw New ArgumentNullException("Input", "Input cannot be Nothing.")
        If Not (Input.CanRead) Then Throw New ArgumentException("Input cannot be read.", "Input")
        If Not (Input.CanSeek) Then Throw New ArgumentException("Input cannot seek.", "Input")

        'Call other method
        Return GetString(Input, EncodingType.Default)

    End Function

    Public Shared Function GetString(ByVal Input As Stream, ByVal TargetEncoding As EncodingType) As String

        'Check Arguments
        If Input Is Nothing Then Throw New ArgumentNullException("Input", "Input cannot be Nothing.")
        If Not (Input.CanRead) Then Throw New ArgumentException("Input cannot be read.", "Input")
        If Not (Input.CanSeek) Then Throw New ArgumentException("Input cannot seek.", "Input")

        'Rewind and load stream
        Input.Position = 0
        Dim Bytes(CInt(Input.Length) - 1) As Byte
        Input.Read(Bytes, 0, Input.Length)

        'Decode
        Return GetString(Bytes, TargetEncoding)

    End Function

#End Region

#Region " XML "

    ''' <summary>
    ''' Encodes a string value using XML encoding.
    ''' </summary>
    ''' <param name="Value">The value to encode.</param>
    ''' <returns>The XML encoded value.</returns>
    Public Shared Function XMLEncode(ByVal Value As String) As String
        Return Value.Replace("&", "&amp;").Replace("'", "&apos;").Replace("""", "&quot;").Replace("<", "&lt;").Replace(">", "&gt;")
    End Function

    ''' <summary>
    ''' Decodes a string value using XML encoding.
    ''' </summary>
    ''' <param name="Value">The value to decode.</param>
    ''' <returns>The XML decoded value.</returns>
    Public Shared Function XMLDecode(ByVal Value As String) As String
        Return Value.Replace("&apos;", "'").Replace("&quot;", """").Replace("&lt;", "<").Replace("&gt;", ">").Replace("&amp;", "&")
    End Function
#End Region

#Region " Mainframe Decoding "

    ''' <summary>
    ''' Take from a string of valid ebcdic characters
    ''' and returns the actual string.
    ''' </summary>
    Public Shared Function ConvertEbcdicToAscii(ByVal strOld As String) As String
        Dim chOld() As Char = strOld.ToCharArray
        Dim strNew As New System.Text.StringBuilder
        For Each chAsciiX As Char In chOld
            strNew.Append(GetAsciiValueFromEbcdic(chAsciiX))
        Next
        Return strNew.ToString
    End Function

    ''' <summary>
    ''' Takes a valid ebcdic character and returns the ascii value
    ''' for that ebcdic character
    ''' </summary>
    Private Shared Function GetAsciiValueFromEbcdic(ByVal strOld As Char) As String
        Dim strRet As String = String.Empty
        If strOld = "}"c Then
            strRet = "0"
        ElseIf strOld = "{"c Then
            strRet = "0"
        ElseIf strOld = "A"c Then
            strRet = "1"
        ElseIf strOld = "B"c Then
            strRet = "2"
        ElseIf strOld = "C"c Then
            strRet = "3"
        ElseIf strOld = "D"c Then
            strRet = "4"
        ElseIf strOld = "E"c Then
            strRet = "5"
        ElseIf strOld = "F"c Then
            strRet = "6"
        ElseIf strOld = "G"c Then
            strRet = "7"
        ElseIf strOld = "H"c Then
            strRet = "8"
        ElseIf strOld = "I"c Then
            strRet = "9"
        ElseIf strOld = "J"c Then
            strRet = "-1"
        ElseIf strOld = "K"c Then
            strRet = "-2"
        ElseIf strOld = "L"c Then
            strRet = "-3"
        ElseIf strOld = "M"c Then
            strRet = "-4"
        ElseIf strOld = "N"c Then
            strRet = "-5"
        ElseIf strOld = "O"c Then
            strRet = "-6"
        ElseIf strOld = "P"c Then
            strRet = "-7"
        ElseIf strOld = "Q"c Then
            strRet = "-8"
        ElseIf strOld = "R"c Then
            strRet = "-9"
        Else
            strRet = strOld
        End If
        Return strRet
    End Function
#End Region

#Region " Private Shared Methods "

    ''' <summary>
    ''' Returns an Encoding type from the enumeration based on the member passed to it.
    ''' </summary>
    ''' <param name="TargetEncoding">The enumeration member to create.</param>
    ''' <returns>The encoding.</returns>
    Private Shared Function GetEncoding(ByVal TargetEncoding As EncodingType) As System.Text.Encoding

        Dim Result As System.Text.Encoding = Nothing
        Select Case TargetEncoding
            Case Encoding.EncodingType.ASCII
                Result = New System.Text.ASCIIEncoding
            Case Encoding.EncodingType.Unicode
                Result = New System.Text.UnicodeEncoding
            Case Encoding.EncodingType.UTF7
                Result = New System.Text.UTF7Encoding
            Case Encoding.EncodingType.UTF8
                Result = New System.Text.UTF8Encoding
            Case EncodingType.Default
                Return System.Text.Encoding.Default
        End Select

        'Return the created encoding
        Return Result

    End Function

#End Region

#End Region

End Class
