' Loads the worksheets of an Excel workbook into one DataSet through the ACE OLE DB provider. The
' constructor keeps the path and rejects a file that does not exist. GetDataFromAllSheets then
' builds the connection string from a key/value dictionary, lists the workbook's tables from the
' provider schema and fills one DataTable per worksheet entry, named after that entry.
Imports System.Data.OleDb
Imports System.Text

Public Class ExcelImporter


    Private fileName As String
    ''' <summary>
    ''' The path is assigned before the existence check, but a missing file throws, so no instance
    ''' is created for it.
    ''' </summary>
    Public Sub New(ByVal fileName As String)
        Me.fileName = fileName
        If Not System.IO.File.Exists(fileName) Then
            Throw New ArgumentException("The specified file name does not exist", "fileName")
        End If
    End Sub

    Public Function GetDataFromAllSheets() As DataSet
        Dim ret As DataSet = New DataSet()
        Dim connStr As String = GetConnectionString(Me.fileName)

        Try
            Using cn As OleDbConnection = New OleDbConnection(connStr)
                cn.Open()

                Dim cmd As OleDbCommand = New OleDbCommand
                cmd.Connection = cn

                ' The restriction array limits the schema rows to entries of type TABLE, while the
                ' null slots leave catalog, schema and name unrestricted.
                Dim sheets As DataTable = cn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

                For Each dr As DataRow In sheets.Rows
                    Dim fullTableName As String = dr("TABLE_NAME").ToString()

                    ' Only schema entries whose name ends in "$" (or "$'" when quoted) are read; all others are skipped.
                    If Not fullTableName.EndsWith("$") AndAlso Not fullTableName.EndsWith("$'") Then
                        Continue For
                    End If
                    ' The square brackets let names containing spaces or the trailing $ be used as
                    ' a table name.
                    cmd.CommandText = String.Format("SELECT * FROM [{0}]", fullTableName)

                    Dim dt As DataTable = New DataTable()
                    ' Each table is added under its schema name, so ret.Tables can be looked up by
                    ' names such as "Sheet1$".
                    dt.TableName = fullTableName
                    Dim da As OleDbDataAdapter = New OleDbDataAdapter(cmd)

                    da.Fill(dt)
                    ret.Tables.Add(dt)
                Next

                cn.Close()
            End Using
        Catch ex As OleDbException
            ' Both handlers rethrow unchanged, and by then the Using block has disposed the
            ' connection.
            Throw
        Catch ex As Exception
            Throw
        End Try

        Return ret
    End Function


    ' Get the connection string for the given file name
    Private Function GetConnectionString(ByVal fileName As String) As String
        ' Build a dictionary of properties
        Dim dict As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        ' Fill the connection string builder
        BuildConnectionString(fileName, dict)

        ' Build the connection string
        Dim stb As StringBuilder = New StringBuilder()

        For Each kvp As KeyValuePair(Of String, String) In dict

            stb.Append(kvp.Key)
            stb.Append("=")
            stb.Append(kvp.Value)
            stb.Append(";")
        Next

        Return stb.ToString()
    End Function

    ' Fill the given dictionary with appropriate properties
    Private Shared Sub BuildConnectionString(ByVal fileName As String, ByVal props As Dictionary(Of String, String))
        props("Provider") = "Microsoft.ACE.OLEDB.12.0;"
        props("Extended Properties") = "Excel 12.0 XML"
        props("Data Source") = fileName
    End Sub
End Class
