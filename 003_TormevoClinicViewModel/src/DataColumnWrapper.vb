''' <summary>
''' One column of the row being edited on the reference table editor: its name, description, type,
''' length, whether it is required, and for a foreign key the records it may point at. The constants
''' name the columns of the table schema the editor reads. ForeignRecordChanged is raised when
''' another foreign record is chosen.
''' </summary>
Public Class DataColumnWrapper
    Inherits ViewModelBase

    Public Const COLUMN_NAME As String = "COLUMN_NAME"
    Public Const COLUMN_DESCRIPTION As String = "COLUMN_DESCRIPTION"
    Public Const DATA_TYPE As String = "DATA_TYPE"
    Public Const IS_NULLABLE As String = "IS_NULLABLE"
    Public Const CHARACTER_MAXIMUM_LENGTH As String = "CHARACTER_MAXIMUM_LENGTH"
    Public Const NUMERIC_PRECISION As String = "NUMERIC_PRECISION"
    Public Const NUMERIC_SCALE As String = "NUMERIC_SCALE"

    Public Event ForeignRecordChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
End Class
