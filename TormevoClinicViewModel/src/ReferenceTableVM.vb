Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Linq
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Xml.Linq
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class ReferenceTableVM

#Region " Methods "

    Public Shared Function GetDisplayColumnNameForForeignTable(ByVal foreignTableName As String) As String
        ' Uses LINQ to XML (http://msdn.microsoft.com/en-us/netframework/dd544703.aspx) 
        ' to get the display column name for a foreign key table
        ' Just in case we get a variries of case in the XML we store
        ' All compares will be done converting to lower case first
        Dim displayCol = From t In Model.ReferenceTable.ForeignKeyToColumnMappings.Elements("Table")
            Where t.Attribute("Name").Value.ToLower = foreignTableName.ToLower()
            Select t.Attribute("ColumnName").Value

        ' SingleOrDefault returns Nothing when no Table element matches. It throws when two
        ' match, for example the same name listed once in upper case and once in lower case.
        Return displayCol.SingleOrDefault()

    End Function

    ''' <summary>
    ''' Unlike the foreign table lookup, this TableName compare is case-sensitive. The result is
    ''' never Nothing. Default hidden columns are appended after the table's own, and duplicates
    ''' are not removed.
    ''' </summary>
    Public Shared Function GetColumnNamesToHide(ByVal TableName As String) As List(Of String)
        ' Uses LINQ to XML (http://msdn.microsoft.com/en-us/netframework/dd544703.aspx) 
        ' to get the columns defined to hide per table in an instance of this application
        Dim columnsToHide = (From e In Model.ReferenceTable.HideColumnsPerTable.Elements("HideColumn")
                Where e.Attribute("TableName").Value = TableName
                Select e.Attribute("ColumnName").Value).ToList()
        If columnsToHide Is Nothing OrElse columnsToHide.Count = 0 Then
            columnsToHide = New List(Of String)()
        End If

        ' Any common column names we want to always hide do here
        columnsToHide.AddRange(Model.ReferenceTable.DefaultHiddenColumns)
        Return columnsToHide

    End Function

    Public Shared Function IsForeignKeyColumn(ByVal colName As String) As Boolean
        ' If IDColumnName is "ID", then "ClinicID" counts as a foreign key but "ID" itself
        ' does not. Names listed in ExcludedColumns never count. And evaluates every part, so
        ' a Nothing name throws.
        If colName.EndsWith(Model.ReferenceTable.IDColumnName) And colName <> Model.ReferenceTable.IDColumnName And Model.ReferenceTable.ExcludedColumns.IndexOf(colName) < 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function GetActualForeignTableName(ByVal sourceTable As String, ByVal columnName As String) As String
        Return Model.ReferenceTable.GetActualForeignTableName(sourceTable, columnName)
    End Function

#End Region 'Methods

End Class
