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

    ''' <summary>The audit columns the editor stamps on the rows it writes.</summary>
    Public Const CreatedByAppUserID As String = "CreatedByAppUserID"
    Public Const CreatedDate As String = "CreatedDate"
    Public Const LastModifiedByAppUserID As String = "LastModifiedByAppUserID"
    Public Const LastModifiedDate As String = "LastModifiedDate"

    ''' <summary>The schema DATA_TYPE values edited as numbers, dates and binary data.</summary>
    Public Shared ReadOnly NumericTypes As New List(Of String) From {"bigint", "int", "smallint", "tinyint", "decimal", "numeric", "money", "smallmoney", "float", "real"}
    Public Shared ReadOnly DateTypes As New List(Of String) From {"date", "datetime", "datetime2", "smalldatetime", "datetimeoffset"}
    Public Shared ReadOnly BinaryTypes As New List(Of String) From {"binary", "varbinary", "image"}

    Public Event ForeignRecordChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

    Public Property TableName As String
    Public Property ColumnName As String
    Public Property ColumnDescription As String
    ''' <summary>"numeric", "decimal", "date", "bit", "binary" or "string".</summary>
    Public Property DataType As String
    Public Property MaxLength As Integer
    Public Property IsRequired As Boolean
    Public Property IsForeignKey As Boolean
    Public Property ForeignTableName As String
    Public Property ForeignRecords As DataTable

    ''' <summary>The value being edited; a change is written back to the row by the editor.</summary>
    Public Property ColumnValue As Object
        Get
            Return m_ColumnValue
        End Get
        Set(value As Object)
            m_ColumnValue = value
            RaisePropertyChanged("ColumnValue")
        End Set
    End Property
    Private m_ColumnValue As Object

    ''' <summary>The foreign record the key points at; choosing another one sets the key.</summary>
    Public Property SelectedForeignRecord As DataRowView
        Get
            Return m_SelectedForeignRecord
        End Get
        Set(value As DataRowView)
            If value Is m_SelectedForeignRecord Then Return
            Dim wasSet As Boolean = m_SelectedForeignRecord IsNot Nothing
            m_SelectedForeignRecord = value
            RaisePropertyChanged("SelectedForeignRecord")
            If wasSet Then
                m_ColumnValue = If(value Is Nothing, DBNull.Value, value(Model.ReferenceTable.IDColumnName))
                RaiseEvent ForeignRecordChanged(Me, New PropertyChangedEventArgs("ColumnValue"))
            End If
        End Set
    End Property
    Private m_SelectedForeignRecord As DataRowView

    ''' <summary>Checks the value against IsRequired and MaxLength; True when it passes.</summary>
    Public Function Validate() As Boolean
        ClearValidationErrors("ColumnValue")
        Dim text As String = If(m_ColumnValue Is Nothing OrElse m_ColumnValue Is DBNull.Value, "", m_ColumnValue.ToString())
        If IsRequired AndAlso text.Trim() = "" Then
            AddValidationError("ColumnValue", String.Format("{0} is required", ColumnName))
        ElseIf MaxLength > 0 AndAlso DataType = "string" AndAlso text.Length > MaxLength Then
            AddValidationError("ColumnValue", String.Format("{0} can't be longer than {1} characters", ColumnName, MaxLength))
        End If
        Return IsValid
    End Function
End Class
