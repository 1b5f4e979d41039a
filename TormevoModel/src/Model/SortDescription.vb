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
        ''' <summary>
        ''' The fields as an ORDER BY list: "Name ASC, WicID DESC"; empty when there are none.
        ''' </summary>
        Public Shared Function GetSortString(SortFields As IEnumerable(Of SortDescription)) As String
            If SortFields Is Nothing Then Return String.Empty
            Return String.Join(", ", SortFields.Select(Function(f) f.FieldName & If(f.Direction = ListSortDirection.Descending, " DESC", " ASC")))
        End Function

    End Class
End Namespace
