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
    End Class
End Namespace
