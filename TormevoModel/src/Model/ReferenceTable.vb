Namespace Tormevo.Model
    ''' <summary>
    ''' Reference Table record, as the view models read it.
    ''' </summary>
    Public Class ReferenceTable
        Public Property ColumnValue As String
        Public Property ColumnName As String
        Public Property IsStatic As Boolean
        Public Property IsAllowAdd As Boolean
        Public Property DataType As String
        ''' <summary>The name of the table (GetRecordsForTable reads its records).</summary>
        Public Property TableName As String

        ''' <summary>The reference tables the editor can open, by name.</summary>
        Public Shared Function GetReferenceTables() As List(Of ReferenceTable)
            Return DataServicesFactory.GetCommonDataservice().GetReferenceTables()
        End Function

        ''' <summary>Suffix of a foreign key column and the name of a table's own key column.</summary>
        Public Shared ReadOnly Property IDColumnName As String = "ID"
        ''' <summary>System tracking fields that the reference table editor leaves alone.</summary>
        Public Shared ReadOnly Property ExcludedColumns As New List(Of String) From {"CreatedBy", "LastModifiedBy", "LastModifiedDate", "Logmaster"}
        ''' <summary>The reference table settings of this installation, as the data service keeps them (an XML document).</summary>
        Private Shared Function Settings(Name As String) As XElement
            Dim document = XElement.Parse(DataServicesFactory.GetCommonDataservice().GetReferenceTableSettings())
            Return If(document.Element(Name), New XElement(Name))
        End Function

        ''' <summary>Mapping elements (SourceTable, ForeignKeyColumnName, TargetTable): foreign keys whose table is not named by the column.</summary>
        Public Shared ReadOnly Property ForeignTableMappings As XElement
            Get
                Return Settings("ForeignTableMappings")
            End Get
        End Property

        ''' <summary>LockedRecord elements (TableName, ColumnName, ColumnValue): records the editor must not change.</summary>
        Public Shared ReadOnly Property LockedRecords As XElement
            Get
                Return Settings("LockedRecords")
            End Get
        End Property

        ''' <summary>Table elements (Name, ColumnName): the column shown for a foreign table's records.</summary>
        Public Shared ReadOnly Property ForeignKeyToColumnMappings As XElement
            Get
                Return Settings("ForeignKeyToColumnMappings")
            End Get
        End Property

        ''' <summary>HideColumn elements (TableName, ColumnName): columns the editor hides in one table.</summary>
        Public Shared ReadOnly Property HideColumnsPerTable As XElement
            Get
                Return Settings("HideColumnsPerTable")
            End Get
        End Property

        ''' <summary>Columns hidden in every table: the system tracking fields.</summary>
        Public Shared ReadOnly Property DefaultHiddenColumns As List(Of String)
            Get
                Return New List(Of String)(ExcludedColumns)
            End Get
        End Property

        ''' <summary>
        ''' The table a foreign key column of the source table points to: the mapped target table, or
        ''' else the column's name without its ID suffix.
        ''' </summary>
        Public Shared Function GetActualForeignTableName(SourceTable As String, ColumnName As String) As String
            Dim mapped = (From m In ForeignTableMappings.Elements("Mapping")
                          Where String.Compare(CStr(m.Attribute("SourceTable")), SourceTable, True) = 0 AndAlso String.Compare(CStr(m.Attribute("ForeignKeyColumnName")), ColumnName, True) = 0
                          Select CStr(m.Attribute("TargetTable"))).FirstOrDefault()
            If Not String.IsNullOrEmpty(mapped) Then Return mapped
            Return ColumnName.Split(New String() {IDColumnName}, StringSplitOptions.RemoveEmptyEntries)(0)
        End Function

        ''' <summary>Every record of the reference table of that name.</summary>
        Public Shared Function GetRecordsForTable(TableName As String) As DataTable
            Return DataServicesFactory.GetCommonDataservice().GetReferenceTableRecords(TableName)
        End Function

        ''' <summary>The records of a foreign table, for picking a foreign key's value.</summary>
        Public Shared Function GetForeignTableRecords(TableName As String) As DataTable
            Return GetRecordsForTable(TableName)
        End Function

        ''' <summary>Saves the edited records of the table (its TableName names the reference table).</summary>
        Public Shared Sub PersistReferenceTableData(Table As DataTable)
            DataServicesFactory.GetCommonDataservice().SaveReferenceTableRecords(Table)
        End Sub

    End Class
End Namespace
