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

        ''' <summary>Suffix of a foreign key column and the name of a table's own key column.</summary>
        Public Shared ReadOnly Property IDColumnName As String = "ID"
        ''' <summary>System tracking fields that the reference table editor leaves alone.</summary>
        Public Shared ReadOnly Property ExcludedColumns As New List(Of String) From {"CreatedBy", "LastModifiedBy", "LastModifiedDate", "Logmaster"}
    End Class
End Namespace
