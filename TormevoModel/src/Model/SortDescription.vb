Namespace Tormevo.Model
    ''' <summary>
    ''' Sort Description record, as the view models read it: a field a page of rows is ordered by.
    ''' </summary>
    Public Class SortDescription
        Public Property FieldName As String
        Public Property Direction As ListSortDirection

        Public Sub New()
        End Sub

        Public Sub New(FieldName As String, Direction As ListSortDirection)
            Me.FieldName = FieldName
            Me.Direction = Direction
        End Sub
    End Class
End Namespace
