Namespace Tormevo.Model
    ''' <summary>
    ''' WICTask Type record, as the view models read it.
    ''' </summary>
    Public Class WICTaskType
        Inherits ModelBase

        Public Property NavPageID As Integer
        Public Property NavPage As NavPage
        Public Property Description As String
        Public Property DefaultPriority As Integer
    End Class
End Namespace
