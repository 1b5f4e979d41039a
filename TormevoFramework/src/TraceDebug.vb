''' <summary>
''' Debug Assistance ...
''' </summary>
Public Class TraceDebug
    Private Shared m_FileLocation As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\"
    Private Shared m_FileName As String = "DebugOutput.txt"
#Region "Properties"
    ''' <summary>
    ''' The file path that debug output will be saved.
    ''' </summary>
    ''' <value>The absolute file path</value>
    Public Shared Property FileLocation As String
        Get
            Return m_FileLocation
        End Get
        Set(value As String)
            m_FileLocation = value
        End Set
    End Property
    ''' <summary>
    ''' The file name that debug output will be saved.
    ''' </summary>
    ''' <value>The file name</value>
    Public Shared Property FileName As String
        Get
            Return m_FileName
        End Get
        Set(value As String)
            m_FileName = value
        End Set
    End Property
    ''' <summary>
    ''' The full file path and name of the output file
    ''' </summary>
    ''' <value>Full path and file name of output file</value>
    Public Shared ReadOnly Property FilePath As String
        Get
            Return FileLocation & FileName
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Takes debug information and writes it to a TraceDebug.Filename located at TraceDebug.FileLocation
    ''' </summary>
    ''' <param name="value">THe string value to write to the file</param>
    Public Shared Sub Write(value As String)
        Dim sb As New System.Text.StringBuilder
        If Not IO.File.Exists(FilePath) Then
            Using sw As IO.FileStream = IO.File.Create(FilePath)
            End Using
        End If
        Using sr As New IO.StreamReader(FilePath)
            sb.Append(sr.ReadToEnd)
        End Using
        sb.AppendLine(value)

        Using w As New IO.StreamWriter(FilePath)
            w.Write(sb.ToString)
        End Using
    End Sub
    ''' <summary>
    ''' Takes debug information and writes it to a TraceDebug.Filename located at TraceDebug.FileLocation
    ''' </summary>
    ''' <param name="Values">A series of items separated with new line delimeters</param>
    Public Shared Sub WriteCS(ParamArray Values As Object())
        Dim sb As New System.Text.StringBuilder
        For Each Value In Values
            sb.Append(Value.ToString)
            sb.Append(",")
        Next
        Write(sb.ToString)
    End Sub
    ''' <summary>
    ''' Takes debug information and writes it to a TraceDebug.Filename located at TraceDebug.FileLocation
    ''' </summary>
    ''' <param name="Values">A series of items separated with new line delimeters along with new line separators on both sides to make lines stand out</param>
    Public Shared Sub WriteLS(ParamArray Values As Object())
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("<-------------------------->")
        For Each Value In Values
            sb.Append(Value.ToString)
            sb.AppendLine(",")
        Next
        Write(sb.ToString)
    End Sub
    ''' <summary>
    ''' Takes debug information and writes it to a TraceDebug.Filename located at TraceDebug.FileLocation
    ''' </summary>
    ''' <param name="Values">A series of items separated with new line delimeters along with new line separators on both sides to make lines stand out</param>
    Public Shared Sub Write(ParamArray Values As DebugItem())
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("<-------------------------->")
        For Each Value In Values
            sb.Append(Value.ToString)
            sb.AppendLine(",")
        Next
        Write(sb.ToString)
    End Sub
End Class
